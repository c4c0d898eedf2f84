' Wraps user32, kernel32, shell32 and ole32 calls to list top-level windows, send them system
' commands, launch files and folders, and show shell and folder-picker dialogs. The window listing
' comes back as flat ArrayList triples of title, handle and a kind number chosen from the window
' style. EnumWindows callbacks get their output list, buffers and options from the static
' windowList, winInfo, textBuf, strictMode and wn_kanri fields. The Collect* methods set these
' fields before enumerating, so two enumerations must not overlap. CollectSharedWindows builds on
' the strict listing and keeps windows with the same class and executable. It then reads text from
' each of them through a 600-byte named file mapping after sending message 36864.
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Every member is Shared, so the class acts as a static helper with no per-instance state.
''' </summary>
Public Class WindowApi

	''' <summary>
	''' Used as wParam by MinimizeWindow, MaximizeWindow and RestoreWindow. SendMessage waits until
	''' the target window has handled the command.
	''' </summary>
	Const WM_SYSCOMMAND As Integer = &H112
	Const SC_RESTORE As Integer = &HF120
	Const SC_MINIMIZE As Integer = &HF020
	Const SC_MAXIMIZE As Integer = &HF030

	''' <summary>
	''' The callbacks append here rather than to an argument. EnumAllWindows, CollectWindowFor and
	''' EnumWindowsByTitle point this field at the caller's list and set it back to Nothing
	''' afterwards.
	''' </summary>
	Private Shared windowList As ArrayList
	''' <summary>
	''' One inline UTF-16 buffer shared by GetWindowText, GetClassName, the CreateFileMapping name
	''' and ReadSharedText. Each of those calls overwrites Text, so copy it out before the next
	''' call.
	''' </summary>
	Private Shared textBuf As TextBuffer
	''' <summary>
	''' Reused by every GetWindowInfo call in the callbacks. Its Size must hold Marshal.SizeOf
	''' before use, and the enumeration entry points set it each time.
	''' </summary>
	Private Shared winInfo As WindowInfo
	''' <summary>
	''' A value of 1 makes style bits 28-30 equal to 536870912 count as kind 2 instead of being
	''' dropped, and lets the titled search accept kind 5. Only the Collect* wrappers set it, so
	''' EnumAllWindows and CollectWindowFor use the last value set.
	''' </summary>
	Private Shared strictMode As Integer

	Public Declare Auto Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
	Public Declare Auto Function SendMessage Lib "user32" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
	Public Declare Auto Function SendMessageX Lib "user32" Alias "SendMessage" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As TextBuffer) As Integer
	Public Declare Auto Function SendMessageXX Lib "user32" Alias "SendMessage" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As System.Text.StringBuilder) As Integer

	''' <summary>
	''' A callback returning False stops EnumWindows; both callbacks here always return True.
	''' </summary>
	Public Delegate Function EnumWindowsProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
	Public Declare Function EnumWindows Lib "user32" (ByVal _
		lpEnumFunc As EnumWindowsProc, ByVal lParam As Integer) As Integer

	Public Declare Function GetForegroundWindow Lib "user32" () As Integer

	Public Declare Auto Function GetWindowText Lib "user32" Alias "GetWindowTextW" (ByVal hwnd As Integer, ByRef lpString As TextBuffer, ByVal cch As Integer) As Integer
	Public Declare Function MoveWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Integer) As Integer
	Public Declare Auto Function GetTopWindow Lib "user32" (ByVal hwnd As Integer) As Integer
	Public Declare Auto Function FindWindow Lib "user32" Alias "FindWindowW" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
	Public Declare Auto Function GetClassName Lib "user32" Alias "GetClassNameW" (ByVal hwnd As Integer, ByRef lpClassName As TextBuffer, ByVal nMaxCount As Integer) As Integer
	Public Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer
	Public Declare Function GetClassLong Lib "user32.dll" Alias "GetClassLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
	Public Declare Function GetClassLongPtr Lib "user32.dll" Alias "GetClassLongPtrA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As IntPtr
	Public Declare Function GetWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
	Public Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As Integer) As Integer
	Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
	Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
	Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
	Public Declare Function IsIconic Lib "user32" (ByVal hwnd As Integer) As Integer
	Public Declare Function IsZoomed Lib "user32.dll" (ByVal hwnd As Integer) As Integer
	Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As Rect) As Integer
	Public Declare Function CreateFileMapping Lib "kernel32.dll" Alias "CreateFileMappingW" (ByVal hFile As Integer, ByVal lpAttributes As Integer, ByVal flProtect As Integer, ByVal dwMaximumSizeHigh As Integer, ByVal dwMaximumSizeLow As Integer, ByRef lpName As TextBuffer) As Integer
	Public Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Integer) As Integer
	Public Declare Function OpenFileMapping Lib "kernel32.dll" Alias "OpenFileMappingW" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByRef lpName As TextBuffer) As Integer
	Public Declare Function MapViewOfFile Lib "kernel32.dll" (ByVal hFileMappingObject As Integer, ByVal dwDesiredAccess As Integer, ByVal dwFileOffsetHigh As Integer, ByVal dwFileOffsetLow As Integer, ByVal dwNumberOfBytesToMap As Integer) As IntPtr
	Public Declare Function UnmapViewOfFile Lib "kernel32.dll" (ByVal lpBaseAddress As IntPtr) As Integer
	Public Declare Function GetLastError Lib "kernel32.dll" () As Integer
	Public Declare Function SHBrowseForFolder Lib "shell32.dll" (ByRef lpbi As BrowseInfo) As IntPtr
	Public Declare Function SendMessageA Lib "user32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
	Public Declare Function SHGetPathFromIDList Lib "shell32.dll" (ByVal pidl As IntPtr, ByRef pszPath As PathBuffer) As Integer
	Public Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal pv As Integer)
	Public Declare Auto Function ShellExecute Lib "Shell32" Alias "ShellExecuteW" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
	Public Declare Unicode Function ShellExecuteEx Lib "Shell32" Alias "ShellExecuteExW" (ByRef lpExecInfo As ShellExecuteInfo) As IntPtr
	Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer
	Public Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Integer
	Public Declare Function RegisterHotKey Lib "user32.dll" (ByVal hwnd As Integer, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
	Public Declare Function UnregisterHotKey Lib "user32.dll" (ByVal hwnd As Integer, ByVal id As Integer) As Integer

	''' <summary>
	''' StartProcess resets this to 0 on every call and sets it to 1 only when a .htm or .html file
	''' is started with no arguments and a non-empty working directory.
	''' </summary>
	Public Shared OpenedAsHtml As Integer = 0

	'デフォルトウィンドウ検出用文言
	Shared wn_kanri As String = "ウィンドウ管理"

	''' <summary>
	''' Returns an empty Size (0, 0) when GetWindowRect fails. Otherwise it adds 1 to each span, so
	''' Left 10 and Right 109 give a width of 100.
	''' </summary>
	Public Shared Function GetWindowSize(ByVal hwnd As Integer) As Size
		Dim rc As Rect
		Dim sz As Size
		If GetWindowRect(hwnd, rc) = 0 Then
			Return sz
		Else
			Dim result As Size = New Size(rc.Right - rc.Left + 1, rc.Bottom - rc.Top + 1)
			Return result
		End If
	End Function

	''' <summary>
	''' Sends message 127 first. If that returns 0, it falls back to the class value at index -34,
	''' using the Ptr variant when IntPtr.Size = 8 and truncating the result to Int32 either way.
	''' </summary>
	Public Shared Function GetSmallIcon(ByVal hwnd As Integer) As Integer
		Dim icon As Integer = SendMessage(hwnd, 127, 0, 0)
		If icon = 0 Then
			If IntPtr.Size = 8 Then
				icon = GetClassLongPtr(hwnd, -34).ToInt32()
			Else
				icon = GetClassLong(hwnd, -34)
			End If
		End If
		Return icon
	End Function

	''' <summary>
	''' Returns 33 when Process.Start does not throw and 32 when it does. arguments and workDir must
	''' not be Nothing, because their Length is read before the Try. EndsWith here is
	''' case-sensitive, so a.HTML leaves the flag at 0.
	''' </summary>
	Public Shared Function StartProcess(ByVal fileName As String, ByVal arguments As String, ByVal workDir As String) As Integer
		OpenedAsHtml = 0
		If arguments.Length = 0 AndAlso workDir.Length >= 1 Then
			If fileName.EndsWith(".htm") OrElse fileName.EndsWith(".html") Then
				OpenedAsHtml = 1
			End If
		End If
		Dim psi As ProcessStartInfo
		Try
			psi = New ProcessStartInfo(fileName, arguments)
			psi.WorkingDirectory = workDir
			Process.Start(psi)
		Catch ex As Exception
			' Clears the flag again so that a failed start never reports an opened HTML file.
			OpenedAsHtml = 0
			Return 32
		End Try
		Return 33
	End Function

	''' <summary>
	''' Registers the hotkey on the form's handle, truncated to Int32. Unregistering needs the same
	''' form and id.
	''' </summary>
	Public Shared Function RegisterHotKeyFor(ByVal form As Form, ByVal id As Integer, ByVal modifiers As Integer, ByVal key As Integer) As Integer
		Return RegisterHotKey(form.Handle.ToInt32(), id, modifiers, key)
	End Function

	Public Shared Function UnregisterHotKeyFor(ByVal form As Form, ByVal id As Integer) As Integer
		Return UnregisterHotKey(form.Handle.ToInt32(), id)
	End Function

	''' <summary>
	''' Opens the shell properties sheet for path, owned by the form's window. Size comes from
	''' Marshal.SizeOf of this Unicode layout, and the API's result is returned as an IntPtr.
	''' </summary>
	Public Shared Function ShowProperties(ByVal path As String, ByVal owner As Form) As IntPtr
		Dim sei As ShellExecuteInfo
		sei = New ShellExecuteInfo()
		sei.Size = Marshal.SizeOf(sei)
		sei.Mask = 1100
		sei.Hwnd = owner.Handle
		sei.Verb = "properties"
		sei.File = path
		sei.Parameters = Nothing
		sei.Directory = Nothing
		Return ShellExecuteEx(sei)
	End Function

	''' <summary>
	''' The ShellExecute result is discarded, so a failure is not reported.
	''' </summary>
	Public Shared Sub OpenInExplorer(ByVal path As String, ByVal owner As Form)
		Dim hwnd As Integer = owner.Handle.ToInt32()
		ShellExecute(hwnd, "explore", path, Nothing, Nothing, 1)
	End Sub

	''' <summary>
	''' kind receives the ClassifyPath result, and 0 or -1 returns 0 without starting anything. An
	''' existing file (2) runs in its own folder, which lets an HTML file set OpenedAsHtml, while a
	''' directory (1) gets an empty working directory. Any other return is 32 or 33 from
	''' StartProcess.
	''' </summary>
	Public Shared Function LaunchTarget(ByVal path As String, ByVal owner As Form, ByRef kind As Integer) As Integer
		Dim dir As String = Nothing
		kind = ClassifyPath(path, dir)
		If kind <= 0 Then
			Return 0
		ElseIf kind = 2 Then
			Return StartProcess(path, "", dir)
		Else
			Return StartProcess(path, "", "")
		End If
	End Function

	''' <summary>
	''' Starts exePath with target in double quotes as its only argument, so C:\d\a b.txt is passed
	''' with quotes around it, and runs it in target's folder. Only an existing file target is used;
	''' directories and missing paths return 0. When it does start, the non-empty arguments leave
	''' OpenedAsHtml at 0.
	''' </summary>
	Public Shared Function LaunchWithArgs(ByVal exePath As String, ByVal owner As Form, ByVal target As String, ByRef kind As Integer) As Integer
		Dim dir As String = Nothing
		kind = ClassifyPath(target, dir)
		If kind <= 0 Then
			Return 0
		ElseIf kind = 2 Then
			Return StartProcess(exePath, """" & target & """", dir)
		Else
			Return 0
		End If
	End Function

	Public Shared Function GetKeyStateValue(ByVal key As Integer) As Integer
		Return GetKeyState(key)
	End Function

	''' <summary>
	''' Tests bit 15 (32768), so a state of 32769 returns -1 (VB True) and a state of 1 returns 0.
	''' </summary>
	Public Shared Function IsKeyDown(ByVal key As Integer) As Integer
		Dim state As Integer = GetKeyState(key)
		If (state And 32768) <> 0 Then
			Return -1
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' Shows the window's Style in a message box, or the 0 set beforehand if GetWindowInfo fails.
	''' result is never assigned, so the return is 0.
	''' </summary>
	Public Shared Function ShowWindowInfoBox(ByVal hwnd As Integer) As Integer
		Dim result As Integer
		Dim info As WindowInfo
		info = New WindowInfo()
		info.Size = Marshal.SizeOf(info)
		info.Style = 0
		GetWindowInfo(hwnd, info)
		MsgBox(info.Style)
		Return result
	End Function

	''' <summary>
	''' Called by EnumWindows and directly by CollectWindowFor. A window is considered only if its
	''' style equals one of six exact values or contains all bits of 80674816 or of 101384192.
	''' </summary>
	Private Shared Function AddWindowProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
		' Overwrites the shared winInfo, whose Size the caller must have set; a zero return skips
		' the window.
		Dim ret As Integer = GetWindowInfo(hwnd, winInfo)
		Dim kind As Integer
		Dim found As Integer = 0
		If ret <> 0 Then
			If winInfo.Style = 885981184 OrElse winInfo.Style = -1261830144 Then
				found = 1
				If winInfo.Style = 885981184 Then
					kind = -2
					' Kind -2 becomes 2 when ExStyle has bit 4 (16) set or all three of its top
					' bits (-536870912) set.
					If (winInfo.ExStyle And 16) = 16 OrElse (winInfo.ExStyle And -536870912) = -536870912 Then
						kind = 2
					End If
				ElseIf winInfo.Style = -1261830144 Then
					kind = -3
				Else
					found = 0
				End If
			ElseIf winInfo.Style = 885653504 OrElse winInfo.Style = -1261827132 Then
				kind = -20
				found = 1
			ElseIf winInfo.Style = 348782592 OrElse winInfo.Style = -1798698044 Then
				kind = 20
				found = 1
			ElseIf (winInfo.Style And 80674816) = 80674816 OrElse (winInfo.Style And 101384192) = 101384192 Then
				' Keeps style bits 28-30: 268435456 is bit 28 alone, 805306368 is bits 28 and 29,
				' and 536870912 is bit 29 alone.
				found = winInfo.Style And 1879048192
				If found = 268435456 Then
					' With bit 28 alone, bits 24 (16777216) and 27 (134217728) pick the kind. Both
					' set gives 3, only bit 24 gives 0, only bit 27 gives 4, and neither gives 1.
					If (winInfo.Style And 16777216) <> 0 Then
						If (winInfo.Style And 134217728) <> 0 Then
							kind = 3
						Else
							kind = 0
						End If
					Else
						If (winInfo.Style And 134217728) <> 0 Then
							kind = 4
						Else
							kind = 1
						End If
					End If
				ElseIf found = 805306368 Then
					kind = 2
				ElseIf found = 536870912 Then
					' Bit 29 alone is listed only in strict mode; otherwise found is cleared and
					' the window is skipped.
					If strictMode = 1 Then
						kind = 2
					Else
						found = 0
					End If
				End If
			End If
		End If
		If found <> 0 Then
			' Reads up to 300 characters, the buffer's SizeConst, and turns an empty title into
			' ??? so every entry has text. Each window adds three entries in a fixed order, so
			' readers step through the list in threes.
			GetWindowText(hwnd, textBuf, 300)
			If textBuf.Text.Length <= 0 Then textBuf.Text = "???"
			windowList.Add(textBuf.Text)
			windowList.Add(hwnd)
			windowList.Add(kind)
		End If
		Return True
	End Function

	''' <summary>
	''' Accepts only three exact styles, plus 113901568 in strict mode, and adds a window only when
	''' its title equals wn_kanri. Entries use the same triple layout as AddWindowProc.
	''' </summary>
	Private Shared Function AddTitledWindowProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
		Dim kind As Integer
		Dim ret As Integer = GetWindowInfo(hwnd, winInfo)
		Dim style, found As Integer
		If ret = 0 Then
			Return True
		Else
			style = winInfo.Style
			If style = 382337024 OrElse style = 919207936 OrElse style = 399114240 Then
				' Keeps the top four bits. Style 382337024 gives 268435456 with bits 24 and 27
				' clear, so kind 1; 399114240 gives 268435456 with bit 24 set, so kind 0;
				' 919207936 gives 805306368, so kind 2.
				found = style And -268435456
				If found = 268435456 Then
					If (style And 16777216) <> 0 Then
						If (style And 134217728) <> 0 Then
							kind = 3
						Else
							kind = 0
						End If
					Else
						If (style And 134217728) <> 0 Then
							kind = 4
						Else
							kind = 1
						End If
					End If
				ElseIf found = 805306368 Then
					kind = 2
				ElseIf found = 536870912 Then
					If strictMode = 1 Then kind = 2
				Else
					found = 0
					If strictMode = 1 Then
						kind = 5
						found = 1
					End If
				End If
			Else
				found = 0
				If strictMode = 1 AndAlso style = 113901568 Then
					kind = 5
					found = 1
				End If
			End If
			If found > 0 Then
				GetWindowText(hwnd, textBuf, 300)
				If textBuf.Text.Length <= 0 Then textBuf.Text = "???"
				' Whole-string match against wn_kanri, which keeps the last title given to either
				' CollectWindowsByTitle variant. An untitled window compares as ???.
				If wn_kanri = textBuf.Text Then
					windowList.Add(textBuf.Text)
					windowList.Add(hwnd)
					windowList.Add(kind)
				End If
			End If
			Return True
		End If
	End Function

	''' <summary>
	''' Entries are appended to whatever list already holds.
	''' </summary>
	Public Shared Sub CollectWindows(ByVal list As ArrayList)
		strictMode = 0
		EnumAllWindows(list)
	End Sub

	Public Shared Sub CollectWindowsStrict(ByVal list As ArrayList)
		strictMode = 1
		EnumAllWindows(list)
	End Sub

	''' <summary>
	''' When called directly, it uses whichever strictMode was set last. A fresh WindowInfo gets its
	''' Size before enumerating, and afterwards the shared field stops referring to the caller's
	''' list.
	''' </summary>
	Public Shared Sub EnumAllWindows(ByVal list As ArrayList)
		windowList = list
		winInfo = New WindowInfo()
		winInfo.Size = Marshal.SizeOf(winInfo)
		Dim ret As Integer = EnumWindows(New EnumWindowsProc(AddressOf AddWindowProc), 0)
		windowList = Nothing
	End Sub

	''' <summary>
	''' Applies the enumeration rules to one window, so list gains either 0 or 3 entries.
	''' </summary>
	Public Shared Sub CollectWindowFor(ByVal list As ArrayList, ByVal hwnd As Integer)
		windowList = list
		winInfo = New WindowInfo()
		winInfo.Size = Marshal.SizeOf(winInfo)
		AddWindowProc(hwnd, 0)
		windowList = Nothing
	End Sub

	''' <summary>
	''' The title stays in wn_kanri for later title searches.
	''' </summary>
	Public Shared Sub CollectWindowsByTitle(ByVal list As ArrayList, ByVal title As String)
		wn_kanri = title
		strictMode = 0
		EnumWindowsByTitle(list)
	End Sub

	Public Shared Sub CollectWindowsByTitleStrict(ByVal list As ArrayList, ByVal title As String)
		wn_kanri = title
		strictMode = 1
		EnumWindowsByTitle(list)
	End Sub

	''' <summary>
	''' Same setup and cleanup as EnumAllWindows, but with the title filter, using the strictMode
	''' and wn_kanri already set.
	''' </summary>
	Public Shared Sub EnumWindowsByTitle(ByVal list As ArrayList)
		windowList = list
		winInfo = New WindowInfo()
		winInfo.Size = Marshal.SizeOf(winInfo)
		Dim ret As Integer = EnumWindows(New EnumWindowsProc(AddressOf AddTitledWindowProc), 0)
		windowList = Nothing
	End Sub

	''' <summary>
	''' The result is discarded, so a refused activation goes unnoticed.
	''' </summary>
	Public Shared Sub BringToFront(ByVal hwnd As Integer)
		Dim ret As Integer = SetForegroundWindow(hwnd)
	End Sub

	Public Shared Function GetTopmostWindow(ByVal hwnd As Integer) As Integer
		Return GetTopWindow(hwnd)
	End Function

	Public Shared Sub MinimizeWindow(ByVal hwnd As Integer)
		SendMessage(hwnd, WM_SYSCOMMAND, SC_MINIMIZE, 0)
	End Sub

	Public Shared Sub MaximizeWindow(ByVal hwnd As Integer)
		SendMessage(hwnd, WM_SYSCOMMAND, SC_MAXIMIZE, 0)
	End Sub

	Public Shared Sub RestoreWindow(ByVal hwnd As Integer)
		SendMessage(hwnd, WM_SYSCOMMAND, SC_RESTORE, 0)
	End Sub

	''' <summary>
	''' Sends message 128 with wParam 0 and icon as lParam, and returns the window's reply.
	''' </summary>
	Public Shared Function SetSmallIcon(ByVal hwnd As Integer, ByVal icon As Integer) As Integer
		Return SendMessage(hwnd, 128, 0, icon)
	End Function

	''' <summary>
	''' The msg and size arguments are ignored: msg is replaced by 36864 and wParam is fixed at 100.
	''' A nonzero reply is taken to mean the target has written into view, which is copied out as a
	''' 300-character TextBuffer into textBuf and text. On a 0 reply, text is left unchanged.
	''' </summary>
	Public Shared Function ReadSharedText(ByVal view As IntPtr, ByVal hwnd As Integer, ByVal msg As Integer, ByVal size As Integer, ByRef text As String) As Integer
		msg = 36864
		Dim ret As Integer
		Dim wParam As Integer = 100
		ret = SendMessage(hwnd, msg, wParam, 0)
		If ret = 0 Then
			Return 0
		Else
			textBuf = CType(Marshal.PtrToStructure(view, GetType(TextBuffer)), TextBuffer)
			text = textBuf.Text
			Return ret
		End If
	End Function

	''' <summary>
	''' Sends the same message but uses the reply as a count of clipboard characters to take. With
	''' clipboard text abcdef and a reply of 4, text becomes abcd and ef is put back; if ret or
	''' fewer characters are present, the clipboard is emptied. A reply of 0 or less returns -1, and
	''' a clipboard without text returns ret with text empty. Clipboard calls need an STA thread.
	''' </summary>
	Public Shared Function CutTextFromClipboard(ByVal hwnd As Integer, ByVal msg As Integer, ByVal size As Integer, ByRef text As String) As Integer
		msg = 36864
		Dim data As IDataObject
		Dim ret As Integer
		Dim wParam As Integer = 100
		ret = SendMessage(hwnd, msg, wParam, 0)
		Dim s As String
		If ret <= 0 Then
			Return -1
		Else
			data = Clipboard.GetDataObject()
			s = ""
			If data.GetDataPresent(DataFormats.Text) Then
				s = CStr(data.GetData(DataFormats.Text))
				If s.Length > ret Then
					Clipboard.SetDataObject(s.Substring(ret))
					s = s.Substring(0, ret)
				Else
					Clipboard.SetDataObject("")
				End If
			End If
			text = s
			Return ret
		End If
	End Function

	''' <summary>
	''' Returns quads of title, handle, kind and shared text, four entries per window instead of the
	''' listing's three. Windows qualify when the strict listing includes them, their class matches
	''' hwnd's class and their process runs the same executable path. hwnd itself always comes last
	''' with the title argument as its fourth entry.
	''' </summary>
	Public Shared Function CollectSharedWindows(ByVal hwnd As Integer, ByVal title As String, ByVal mapName As String) As ArrayList
		Dim hMap As Integer
		Dim view As IntPtr
		Dim text As String
		Dim all As New ArrayList()
		Dim result As New ArrayList()
		CollectWindowsStrict(all)
		' Integer division, so 9 listed entries give 3 windows.
		Dim count As Integer = all.Count \ 3
		Dim other, i, selfIndex, pid, idx, ret, closeRet As Integer
		Dim proc As Process
		Dim exePath, className, otherPath As String
		If count > 0 Then
			If mapName.Length > 0 Then
				textBuf.Text = mapName
				' Backed by the paging file (handle -1) and sized at 600 bytes, which is exactly
				' one TextBuffer of 300 UTF-16 characters. The name goes in through the shared
				' textBuf.
				hMap = CreateFileMapping(-1, 0, 4, 0, 600, textBuf)
				If hMap <> 0 Then
					' On 183 the new handle is closed before throwing, so no handle is left open
					' on this path.
					If GetLastError() = 183 Then
						CloseHandle(hMap)
						Throw New Exception("マッピングファイルは既に作成されています。")
					End If
					' view stays IntPtr.Zero when the handle is 0, when mapping fails, or when
					' mapName is empty (hMap is then 1). Any of these leads to the single fallback
					' quad of "", hwnd, 2, title.
					view = MapViewOfFile(hMap, 6, 0, 0, 600)
				End If
			Else
				hMap = 1
			End If
		End If
		If count = 0 OrElse hMap = 0 OrElse view.Equals(IntPtr.Zero) Then
			With result
				.Add("")
				.Add(hwnd)
				.Add(2)
				.Add(title)
			End With
			Return result
		Else
			' Reading the caller's own executable path is not wrapped in a Try, so an exception
			' here reaches the caller. Other windows whose path cannot be read get "" and are
			' skipped.
			pid = GetProcessIdOf(hwnd)
			proc = Process.GetProcessById(pid)
			exePath = proc.MainModule.FileName
			proc.Close()
			proc.Dispose()
			selfIndex = -1
			className = GetClassNameOf(hwnd)
			With result
				For i = 0 To count - 1
					idx = i * 3
					other = CInt(all(idx + 1))
					' Records hwnd's own position instead of adding it, so it can be appended
					' after all the others.
					If other = hwnd Then
						selfIndex = idx
					ElseIf className = GetClassNameOf(other) Then
						pid = GetProcessIdOf(other)
						Try
							proc = Process.GetProcessById(pid)
							otherPath = proc.MainModule.FileName
							proc.Close()
							proc.Dispose()
						Catch ex As Exception
							otherPath = ""
						End Try
						If otherPath = exePath Then
							.Add(all(idx))
							.Add(other)
							.Add(all(idx + 2))
							' Matching windows are queried one after another through the same
							' view, and a reply of 0 stores "" as the fourth entry.
							ret = ReadSharedText(view, other, 36864, 100, text)
							If ret > 0 Then
								.Add(text)
							Else
								.Add("")
							End If
						End If
					End If
				Next
				' If hwnd was not in the strict listing, its quad uses title "" and kind 2, as in
				' the fallback.
				If selfIndex >= 0 Then
					.Add(all(selfIndex))
					.Add(hwnd)
					.Add(all(selfIndex + 2))
					.Add(title)
				Else
					.Add("")
					.Add(hwnd)
					.Add(2)
					.Add(title)
				End If
			End With
			' The view is unmapped before its mapping handle is closed, and neither result is
			' checked.
			closeRet = UnmapViewOfFile(view)
			closeRet = CloseHandle(hMap)
			Return result
		End If
	End Function

	''' <summary>
	''' Returns 0 whatever MoveWindow reports; the final 1 requests a repaint.
	''' </summary>
	Public Shared Function MoveWindowTo(ByVal hwnd As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
		MoveWindow(hwnd, x, y, width, height, 1)
		Return 0
	End Function

	Public Shared Function FindWindowByName(ByVal className As String, ByVal windowName As String) As Integer
		Return FindWindow(className, windowName)
	End Function

	''' <summary>
	''' Uses the shared textBuf, up to 300 characters, and a zero return gives "".
	''' </summary>
	Public Shared Function GetClassNameOf(ByVal hwnd As Integer) As String
		If GetClassName(hwnd, textBuf, 300) = 0 Then
			Return ""
		Else
			Return textBuf.Text
		End If
	End Function

	''' <summary>
	''' The thread id returned by the call is discarded; only the process id written to pid is kept.
	''' </summary>
	Public Shared Function GetProcessIdOf(ByVal hwnd As Integer) As Integer
		Dim pid As Integer
		GetWindowThreadProcessId(hwnd, pid)
		Return pid
	End Function

	''' <summary>
	''' Returns the chosen folder path, or "" on cancel. The 300-space display-name buffer and, when
	''' initialPath is given, the callback data are ANSI copies in global memory, and both are freed
	''' on either return path. The callback is installed only when there is an initial path to
	''' select.
	''' </summary>
	Public Shared Function BrowseForFolder(ByVal owner As IntPtr, ByVal initialPath As String) As String
		Dim bi As BrowseInfo
		Dim pathBuf As PathBuffer
		Dim pidl As IntPtr
		Dim displayName As String = New String(" "c, 300)
		pathBuf = New PathBuffer()
		bi.Owner = owner
		bi.RootFolder = 0
		bi.Title = "初期化の対象となるフォルダを選択してください"
		bi.Flags = 1
		bi.DisplayName = Marshal.StringToHGlobalAnsi(displayName)
		If initialPath.Length > 0 Then
			bi.Callback = New BrowseCallback(AddressOf OnBrowseCallback)
			bi.CallbackData = Marshal.StringToHGlobalAnsi(initialPath)
		End If
		pidl = SHBrowseForFolder(bi)
		If pidl.Equals(IntPtr.Zero) Then
			Marshal.FreeHGlobal(bi.DisplayName)
			If initialPath.Length > 0 Then Marshal.FreeHGlobal(bi.CallbackData)
			Marshal.FreeCoTaskMem(pidl)
			Return ""
		Else
			displayName = Marshal.PtrToStringAnsi(bi.DisplayName)
			SHGetPathFromIDList(pidl, pathBuf)
			Marshal.FreeHGlobal(bi.DisplayName)
			If initialPath.Length > 0 Then Marshal.FreeHGlobal(bi.CallbackData)
			Marshal.FreeCoTaskMem(pidl)
			Return pathBuf.Path
		End If
	End Function

	''' <summary>
	''' When uMsg is 1, it sends message 1126 with wParam 1 and the ANSI path pointer from
	''' CallbackData. SendMessageA matches the ANSI buffer allocated for it. The callback always
	''' returns 0.
	''' </summary>
	Private Shared Function OnBrowseCallback(ByVal hwnd As IntPtr, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As IntPtr) As Integer
		If uMsg = 1 Then SendMessageA(hwnd, 1126, 1, lpData)
		Return 0
	End Function

	''' <summary>
	''' Returns 1 for an existing directory, 2 for an existing file (with dir set to its folder), 0
	''' when neither exists, and -1 when FileInfo throws. dir is "" for every result except 2.
	''' </summary>
	Public Shared Function ClassifyPath(ByVal path As String, ByRef dir As String) As Integer
		dir = ""
		Dim kind As Integer
		Dim fi As FileInfo
		If IsDirectoryPath(path) Then
			kind = 1
		Else
			Try
				fi = New FileInfo(path)
				If Not fi.Exists Then
					Return 0
				End If
				dir = fi.DirectoryName
				kind = 2
			Catch ex As Exception
				kind = -1
			End Try
		End If
		Return kind
	End Function

	''' <summary>
	''' Any exception from DirectoryInfo counts as False.
	''' </summary>
	Public Shared Function IsDirectoryPath(ByVal path As String) As Boolean
		Dim result As Boolean
		Try
			Dim di As New DirectoryInfo(path)
			result = di.Exists
		Catch ex As Exception
			result = False
		End Try
		Return result
	End Function

	''' <summary>
	''' Reads the style at index -16 and tests bit 28 (268435456), the same bit that the enumeration
	''' callbacks look for when found equals 268435456.
	''' </summary>
	Public Shared Function IsWindowVisible(ByVal hwnd As Integer) As Boolean
		Dim style As Integer = GetWindowLong(hwnd, -16)
		Return (style And 268435456) = 268435456
	End Function

	''' <summary>
	''' An inline buffer of 300 UTF-16 characters (600 bytes) that the APIs write into when it is
	''' passed ByRef, so the length 300 passed to GetWindowText and GetClassName must not exceed
	''' SizeConst. ReadSharedText reads the same 600-byte layout from the mapped view.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
	Public Structure TextBuffer
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=300)>
		Public Text As String
	End Structure

	''' <summary>
	''' Has no CharSet, so it marshals as ANSI, matching the non-Auto Declare of SHGetPathFromIDList
	''' that fills it.
	''' </summary>
	Public Structure PathBuffer
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=300)>
		Public Path As String
	End Structure

	Public Structure Rect
		Public Left As Integer
		Public Top As Integer
		Public Right As Integer
		Public Bottom As Integer
	End Structure

	Public Delegate Function BrowseCallback(ByVal hWnd As IntPtr, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As IntPtr) As Integer

	''' <summary>
	''' Field order follows the browse-info layout the API reads. Title marshals as an ANSI string
	''' and Callback as a function pointer, while DisplayName and CallbackData point to buffers that
	''' BrowseForFolder allocates and frees.
	''' </summary>
	Public Structure BrowseInfo
		Public Owner As IntPtr
		Public RootFolder As Integer
		Public DisplayName As IntPtr
		Public Title As String
		Public Flags As Integer
		Public Callback As BrowseCallback
		Public CallbackData As IntPtr
		Public ImageIndex As Integer
	End Structure

	''' <summary>
	''' A Unicode layout to match ShellExecuteExW. Size must hold Marshal.SizeOf of this structure,
	''' which ShowProperties sets.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
	Public Structure ShellExecuteInfo
		Public Size As Integer
		Public Mask As Integer
		Public Hwnd As IntPtr
		Public Verb As String
		Public File As String
		Public Parameters As String
		Public Directory As String
		Public Show As Integer
		Public InstApp As IntPtr
		Public IdList As IntPtr
		Public ClassName As String
		Public ClassKey As IntPtr
		Public HotKey As Integer
		Public Icon As IntPtr
		Public Process As IntPtr
	End Structure

End Class
