' Looks up the shell's icon for a file path, or for an extension when the string starts with a
' dot, and returns it as an Icon or a Bitmap. The Bitmap functions call the Icon functions, and
' the Icon functions fill a SHFILEINFO through SHGetFileInfo, clone the returned handle and
' release the native one. Failures come back as Nothing, except a missing shell library, which
' yields the generic application icon.
Imports System.Runtime.InteropServices

Public Class MyIcon

    ' See SHGetFileInfo function in PInvoke.net: http://pinvoke.net/default.aspx/shell32.SHGetFileInfo
    Friend NotInheritable Class NativeMethods
        ''' <summary>
        ''' Length of the display-name buffer; GetSmallIcon and GetLargeIcon presize szDisplayName
        ''' to the same 260 characters so the string matches its ByValTStr slot.
        ''' </summary>
        Friend Const MAX_PATH As Integer = 260
        Friend Const SHGFI_ICON As Integer = &H100
        Friend Const SHGFI_USEFILEATTRIBUTES As Integer = &H10
        Friend Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

        Friend Enum IconSize
            SHGFI_LARGEICON = 0
            SHGFI_SMALLICON = 1
        End Enum

        ''' <summary>
        ''' With CharSet.Ansi the ByValTStr fields marshal as single-byte characters, so the
        ''' structure's layout agrees with the ANSI form of the call and with the size passed as
        ''' cbFileInfo.
        ''' </summary>
        <DllImport("shell32.dll", EntryPoint:="SHGetFileInfo", CharSet:=CharSet.Ansi)>
        Friend Shared Function SHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
        End Function

        <DllImport("user32.dll", EntryPoint:="DestroyIcon", SetLastError:=True)>
        Friend Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
        End Function

        Friend Structure SHFILEINFO

            Public hIcon As IntPtr
            ' : handle to the icon that represents the file
            Public iIcon As Integer
            ' : index of the icon image within the system image list
            Public dwAttributes As Integer
            ' : various attributes of the specified file or folder
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)>
            Public szDisplayName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
            Public szTypeName As String
        End Structure

    End Class

    Public Shared Function GetSmallIcon(ByVal path As String) As Icon
        Try
            Dim dwAttr As Integer = 0
            ' The flag bits don't overlap, so adding them combines them: &H100 + 1 = &H101 asks
            ' for the small icon of an existing file or folder.
            Dim uFlags As Integer = NativeMethods.SHGFI_ICON + NativeMethods.IconSize.SHGFI_SMALLICON
            ' A leading dot marks an extension such as ".txt" rather than a real file;
            ' SHGFI_USEFILEATTRIBUTES with FILE_ATTRIBUTE_NORMAL lets the shell answer from the
            ' attributes alone, giving flags &H10 + &H100 + 1 = &H111.
            If path.StartsWith(".") Then
                dwAttr = NativeMethods.FILE_ATTRIBUTE_NORMAL
                uFlags = NativeMethods.SHGFI_USEFILEATTRIBUTES + NativeMethods.SHGFI_ICON + NativeMethods.IconSize.SHGFI_SMALLICON
            End If

            Dim shinfo As NativeMethods.SHFILEINFO = New NativeMethods.SHFILEINFO()
            ' Both strings are filled to their marshalled lengths, 260 and 80, so the structure
            ' sent to the native call carries buffers of the declared size.
            shinfo.szDisplayName = New String(ControlChars.NullChar, 260)
            shinfo.szTypeName = New String(ControlChars.NullChar, 80)
            NativeMethods.SHGetFileInfo(path, dwAttr, shinfo, Marshal.SizeOf(shinfo), uFlags)
            ' The Icon is cloned, so the native handle can be released with DestroyIcon. This line
            ' is only reached when SHGetFileInfo ran, so never on a platform without the shell.
            Dim ico As Icon = CType(Icon.FromHandle(shinfo.hIcon).Clone(), Icon)
            NativeMethods.DestroyIcon(shinfo.hIcon)
            Return ico

        Catch ex As DllNotFoundException
            ' No shell on this platform: the plain application icon stands for every path.
            Return SystemIcons.Application
        Catch ex As Exception
            ' Any other failure yields Nothing, for example a null path failing at StartsWith, or
            ' a call that found no icon and left hIcon at zero, which Icon.FromHandle rejects.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as GetSmallIcon with IconSize 0, so the flags are &amp;H100, or
    ''' &amp;H110 for an extension.
    ''' </summary>
    Public Shared Function GetLargeIcon(ByVal path As String) As Icon
        Try
            Dim dwAttr As Integer = 0
            Dim uFlags As Integer = NativeMethods.SHGFI_ICON + NativeMethods.IconSize.SHGFI_LARGEICON
            If path.StartsWith(".") Then
                dwAttr = NativeMethods.FILE_ATTRIBUTE_NORMAL
                uFlags = NativeMethods.SHGFI_USEFILEATTRIBUTES + NativeMethods.SHGFI_ICON + NativeMethods.IconSize.SHGFI_LARGEICON
            End If

            Dim shinfo As NativeMethods.SHFILEINFO = New NativeMethods.SHFILEINFO()
            shinfo.szDisplayName = New String(ControlChars.NullChar, 260)
            shinfo.szTypeName = New String(ControlChars.NullChar, 80)
            NativeMethods.SHGetFileInfo(path, dwAttr, shinfo, Marshal.SizeOf(shinfo), uFlags)
            Dim ico As Icon = CType(Icon.FromHandle(shinfo.hIcon).Clone(), Icon)
            NativeMethods.DestroyIcon(shinfo.hIcon)
            Return ico

        Catch ex As DllNotFoundException
            ' No shell on this platform: the plain application icon stands for every path.
            Return SystemIcons.Application
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetSmallIconToBitmap(ByVal path As String) As System.Drawing.Bitmap

        Try
            Dim icon As Icon = MyIcon.GetSmallIcon(path)
            ' GetSmallIcon signals failure with Nothing instead of throwing, so that case is
            ' checked before ToBitmap; the Catch covers a failure inside ToBitmap itself.
            If icon Is Nothing Then Return Nothing
            Return icon.ToBitmap()
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Mirrors GetSmallIconToBitmap but takes its icon from GetLargeIcon.
    ''' </summary>
    Public Shared Function GetLargeIconToBitmap(ByVal path As String) As System.Drawing.Bitmap

        Try
            Dim icon As Icon = MyIcon.GetLargeIcon(path)
            If icon Is Nothing Then Return Nothing
            Return icon.ToBitmap()
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
End Class
