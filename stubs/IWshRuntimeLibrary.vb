' A Visual Basic replacement for the COM library IWshRuntimeLibrary (Windows Script Host Object
' Model), which is not to be had off Windows. It gives what NorveRa reads from shortcuts
' (MainForm.ResolveShortcutTarget and ResolveShortcutWithWorkingDir): the target path and the
' working directory, read from the .lnk file itself as the Shell Link Binary File Format
' ([MS-SHLLINK]) lays it out.
Namespace Global.IWshRuntimeLibrary

    Public Class WshShell

        ''' <summary>
        ''' Reads the shortcut at path. As with the COM object, a path where there is no file yet gives
        ''' an empty shortcut.
        ''' </summary>
        Public Function CreateShortcut(ByVal path As String) As Object
            Dim shortcut As New WshShortcut()
            If System.IO.File.Exists(path) Then shortcut.Read(System.IO.File.ReadAllBytes(path))
            Return shortcut
        End Function

    End Class

    Public Class WshShortcut

        ' LinkFlags of the header
        Private Const HasLinkTargetIDList As Integer = &H1
        Private Const HasLinkInfo As Integer = &H2
        Private Const HasName As Integer = &H4
        Private Const HasRelativePath As Integer = &H8
        Private Const HasWorkingDir As Integer = &H10
        Private Const IsUnicode As Integer = &H80

        ''' <summary>
        ''' The target as the LinkInfo structure gives it; "" when the shortcut has none (a target known
        ''' only by its item ID list).
        ''' </summary>
        Public Property TargetPath As String = ""
        Public Property WorkingDirectory As String = ""

        ''' <summary>
        ''' The file is the header (HeaderSize bytes, LinkFlags at 20), then the LinkTargetIDList and the
        ''' LinkInfo when the flags say so, then the StringData in the order NAME_STRING, RELATIVE_PATH,
        ''' WORKING_DIR, each a 16-bit character count and the characters.
        ''' </summary>
        Friend Sub Read(ByVal data() As Byte)
            Dim flags As Integer = BitConverter.ToInt32(data, 20)
            Dim pos As Integer = BitConverter.ToInt32(data, 0)
            If (flags And HasLinkTargetIDList) <> 0 Then pos += 2 + BitConverter.ToUInt16(data, pos)
            If (flags And HasLinkInfo) <> 0 Then
                TargetPath = ReadLinkInfo(data, pos)
                pos += BitConverter.ToInt32(data, pos)
            End If
            Dim unicode As Boolean = (flags And IsUnicode) <> 0
            For Each bit As Integer In {HasName, HasRelativePath, HasWorkingDir}
                If (flags And bit) <> 0 Then
                    Dim size As Integer = BitConverter.ToUInt16(data, pos) * If(unicode, 2, 1)
                    If bit = HasWorkingDir Then WorkingDirectory = TextEncoding(unicode).GetString(data, pos + 2, size)
                    pos += 2 + size
                End If
            Next
        End Sub

        ''' <summary>
        ''' LinkInfo at pos: LocalBasePath for a target on a local volume, followed by
        ''' CommonPathSuffix; for a target on a share, the NetName of the CommonNetworkRelativeLink,
        ''' then a separator and CommonPathSuffix unless that is empty. A header of 36 bytes or more
        ''' holds the offsets of Unicode forms of LocalBasePath and CommonPathSuffix, used then.
        ''' </summary>
        Private Shared Function ReadLinkInfo(ByVal data() As Byte, ByVal pos As Integer) As String
            Dim unicode As Boolean = BitConverter.ToInt32(data, pos + 4) >= 36
            Dim suffix As String = ReadString(data, pos + BitConverter.ToInt32(data, pos + If(unicode, 32, 24)), unicode)
            If (BitConverter.ToInt32(data, pos + 8) And 1) <> 0 Then
                Return ReadString(data, pos + BitConverter.ToInt32(data, pos + If(unicode, 28, 16)), unicode) & suffix
            End If
            Dim netLink As Integer = pos + BitConverter.ToInt32(data, pos + 20)
            If suffix.Length > 0 Then suffix = "\" & suffix
            Return ReadString(data, netLink + BitConverter.ToInt32(data, netLink + 8), False) & suffix
        End Function

        ''' <summary>
        ''' A NUL-terminated string at pos, Unicode (UTF-16) or in the system code page.
        ''' </summary>
        Private Shared Function ReadString(ByVal data() As Byte, ByVal pos As Integer, ByVal unicode As Boolean) As String
            Dim s As String = TextEncoding(unicode).GetString(data, pos, data.Length - pos)
            Return s.Substring(0, s.IndexOf(ChrW(0)))
        End Function

        Private Shared Function TextEncoding(ByVal unicode As Boolean) As System.Text.Encoding
            If unicode Then Return System.Text.Encoding.Unicode
            Return System.Text.Encoding.Default
        End Function

    End Class

End Namespace
