' Gets the shell icon for a file path, or for a name starting with a dot such as an extension,
' through SHGetFileInfo in shell32, and returns it as a managed Icon or Bitmap. Each icon call
' fills an SHFILEINFO, clones the Icon made from its handle, and then frees that handle with
' DestroyIcon. Any exception, including one from a null path, makes the call return Nothing
' instead of throwing, and the bitmap variants pass that Nothing on.
Imports System.Runtime.InteropServices

Public Class clsIcon

   ''' <summary>
   ''' A path starting with a dot switches the attribute argument to FILE_ATTRIBUTE_NORMAL and uses
   ''' a different flag value. If the call fills no icon, hIcon stays zero, Icon.FromHandle fails,
   ''' and the Catch returns Nothing.
   ''' </summary>
   Public Shared Function GetSmallIcon(path As String) As System.Drawing.Icon
      Try
         Dim iFlag As Integer = 0
         Dim attr As Integer = 257
         If path.StartsWith(".") Then
            iFlag = NativeMethods.FILE_ATTRIBUTE_NORMAL
            attr = 273
         End If

         Dim fi As NativeMethods.SHFILEINFO
         fi = New NativeMethods.SHFILEINFO()
         ' The strings are pre-sized to the SizeConst lengths declared on the structure, MAX_PATH
         ' and 80.
         fi.szDisplayName = New String(CChar(vbNullChar), NativeMethods.MAX_PATH)
         fi.szTypeName = New String(CChar(vbNullChar), 80)


         NativeMethods.SHGetFileInfo(path,
                                     iFlag,
                                     fi,
                                     Marshal.SizeOf(fi),
                                     attr)
         ' The clone is returned, so the caller does not hold the Icon that wraps the handle
         ' destroyed on the next line.
         Dim ico As System.Drawing.Icon = CType(System.Drawing.Icon.FromHandle(fi.hIcon).Clone(), System.Drawing.Icon)
         NativeMethods.DestroyIcon(fi.hIcon)
         Return ico
      Catch
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' Same steps as GetSmallIcon, but the default flag value is SHGFI_ICON alone, and a separate
   ''' value is used for names starting with a dot.
   ''' </summary>
   Public Shared Function GetLargeIcon(path As String) As System.Drawing.Icon
      Try
         Dim iFlag As Integer = 0
         Dim attr As Integer = NativeMethods.SHGFI_ICON
         If path.StartsWith(".") Then
            iFlag = NativeMethods.FILE_ATTRIBUTE_NORMAL
            attr = 272
         End If

         Dim fi As NativeMethods.SHFILEINFO
         fi = New NativeMethods.SHFILEINFO()
         fi.szDisplayName = New String(CChar(vbNullChar), NativeMethods.MAX_PATH)
         fi.szTypeName = New String(CChar(vbNullChar), 80)

         NativeMethods.SHGetFileInfo(path,
                                     iFlag,
                                     fi,
                                     Marshal.SizeOf(fi),
                                     attr)
         Dim ico As System.Drawing.Icon = CType(System.Drawing.Icon.FromHandle(fi.hIcon).Clone(), System.Drawing.Icon)
         NativeMethods.DestroyIcon(fi.hIcon)
         Return ico
      Catch
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' Converts the small icon with ToBitmap, and returns Nothing whenever GetSmallIcon does.
   ''' </summary>
   Public Shared Function GetSmallIconToBitmap(path As String) As System.Drawing.Bitmap
      Try
         Dim aIcon As System.Drawing.Icon = GetSmallIcon(path)
         If aIcon Is Nothing Then Return Nothing
         Return aIcon.ToBitmap
      Catch
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' Converts the large icon with ToBitmap, and returns Nothing whenever GetLargeIcon does.
   ''' </summary>
   Public Shared Function GetLargeIconToBitmap(path As String) As System.Drawing.Bitmap
      Try
         Dim aIcon As System.Drawing.Icon = GetLargeIcon(path)
         If aIcon Is Nothing Then Return Nothing
         Return aIcon.ToBitmap
      Catch
         Return Nothing
      End Try
   End Function

   Friend NotInheritable Class NativeMethods

      Friend Const MAX_PATH As Integer = 260
      Friend Const SHGFI_ICON As Integer = &H100
      Friend Const SHGFI_USEFILEATTRIBUTES As Integer = &H10
      Friend Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

      Friend Enum IconSize As Integer
         SHGFI_LARGEICON = 0     ' The large icon
         SHGFI_SMALLICON = &H1   ' The small icon
      End Enum

      ''' <summary>
      ''' The field order and types must match the native layout, because the structure is passed by
      ''' reference and written by shell32. ByValTStr with SizeConst lays the two strings out as
      ''' fixed inline buffers.
      ''' </summary>
      Friend Structure SHFILEINFO
         ' handle to the icon representing the file
         Public hIcon As IntPtr
         ' index of the icon within the image list
         Public iIcon As Integer
         ' various attributes of the file
         Public dwAttributes As Integer
         ' path to the file
         <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)>
         Public szDisplayName As String
         ' file type
         <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
         Public szTypeName As String
      End Structure

      ''' <summary>
      ''' Declared with the Ansi character set, so the path and the structure's strings are
      ''' marshalled as single-byte text. The structure is filled in through psfi.
      ''' </summary>
      <DllImport("shell32.dll", CharSet:=CharSet.Ansi)>
      Friend Shared Function SHGetFileInfo(ByVal pszPath As String,
                                           ByVal dwFileAttributes As Integer,
                                           ByRef psfi As SHFILEINFO,
                                           ByVal cbFileInfo As Integer,
                                           ByVal uFlags As Integer) _
                                           As IntPtr
      End Function

      ''' <summary>
      ''' Frees the native icon handle obtained from SHGetFileInfo. With SetLastError on, a failure
      ''' code can be read through Marshal.GetLastWin32Error.
      ''' </summary>
      <DllImport("user32.dll", SetLastError:=True)>
      Friend Shared Function DestroyIcon(ByVal hIcon As IntPtr) _
                  As Boolean
      End Function
   End Class

End Class
