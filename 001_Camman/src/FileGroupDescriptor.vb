Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Windows.Forms

Public Class FileGroupDescriptor

    ''' <summary>
    ''' Format names used with GetDataPresent and GetData. In GetData, DataFormats.GetFormat also
    ''' turns one into a numeric id. The W name carries the Unicode descriptor and the A name the
    ''' ANSI one. FileContents holds each file's bytes, addressed by item index.
    ''' </summary>
    Private Const FileGroupDescriptorW As String = "FileGroupDescriptorW"
    Private Const FileGroupDescriptorA As String = "FileGroupDescriptor"
    Private Const FileContents As String = "FileContents"
    ''' <summary>
    ''' Result type of CanDecode, which tests DropFile first, then DecodeW, then DecodeA, and
    ''' returns No when none of them matches.
    ''' </summary>
    Public Enum enumDecode
        No   ' Kein Import möglich
        DropFile   ' Drop einer Datei
        DecodeW
        DecodeA
    End Enum
    ''' <summary>
    ''' Takes outlook file group descriptor formatted data and returns the files it contains
    ''' </summary>
    ''' <param name="data"></param>
    Public Shared Function DecodeW(data As System.Windows.Forms.IDataObject) As List(Of File)

        ' Starts at Zero so that the Finally block has a defined pointer to free even when an
        ' exception is thrown before AllocHGlobal runs.
        Dim pFGD As IntPtr = IntPtr.Zero
        Try

            ' DirectCast needs the descriptor to come back as a MemoryStream, and callers are
            ' expected to check CanDecodeW first; any other type throws out of DecodeW.
            Dim fgd = DirectCast(data.GetData(FileGroupDescriptorW), MemoryStream)

            ' The upper bound is Length - 1, so the array holds exactly Length bytes; an empty
            ' stream gives bound -1 and a zero-length array. The stream is read in one call and
            ' then closed.
            Dim bytes(CInt(fgd.Length - 1)) As Byte
            Call fgd.Read(bytes, 0, bytes.Length)
            Call fgd.Close()

            ' Pointer size decides, per item below, whether the name comes from raw memory or from
            ' the marshalled cFileName field.
            Dim is64bit As Boolean = Is64BitApp()

            ' The bytes are copied into unmanaged memory so that PtrToStructure can read the count
            ' and the loop can walk the descriptor array by pointer arithmetic; the Finally block
            ' frees this block.
            pFGD = Marshal.AllocHGlobal(bytes.Length)
            Marshal.Copy(bytes, 0, pFGD, bytes.Length)
            ' Only cItems is read through this header structure; the descriptors themselves are
            ' read one by one from pFD.
            Dim gd = DirectCast(Marshal.PtrToStructure(pFGD, GetType(NativeMethods.FILEGROUPDESCRIPTORW)), NativeMethods.FILEGROUPDESCRIPTORW)

            Dim files = New List(Of File)()
            ' The first descriptor starts right after the 4-byte UInteger count, so with pFGD at
            ' 0x1000 the first pFD is 0x1004.
            Dim pFD As IntPtr = New IntPtr(pFGD.ToInt64() + Marshal.SizeOf(GetType(UInteger)))
            ' A count of zero skips this loop and the content loop, and DecodeW returns an empty
            ' list.
            For i As Integer = 0 To CInt(gd.cItems) - 1

                Dim filename As String = ""
                If is64bit Then
                    ' Reads 260 UTF-16 characters from the start of the current descriptor, drops
                    ' the first 36 characters (72 bytes), then cuts at the first NUL. In a 32-bit
                    ' process filename stays empty and cFileName is used instead.
                    filename = Marshal.PtrToStringUni(pFD, 260)
                    filename = filename.Substring(36)
                    Dim index As Integer = filename.IndexOf(Convert.ToChar(0))
                    If index > -1 Then
                        filename = filename.Substring(0, index)
                    End If


                End If

                ' Marshal.SizeOf(fd) is the marshalled size of FILEDESCRIPTORW, and it serves as
                ' the stride to the next descriptor; its 260-character Unicode name alone takes
                ' 520 bytes.
                Dim fd = DirectCast(Marshal.PtrToStructure(pFD, GetType(NativeMethods.FILEDESCRIPTORW)), NativeMethods.FILEDESCRIPTORW)
                pFD = New IntPtr(pFD.ToInt64() + Marshal.SizeOf(fd))

                Dim entry = New File()
                entry.Name = fd.cFileName
                If is64bit = True Then
                    entry.Name = filename
                End If
                ' Joins the two 32-bit halves as high shifted left 32 plus low, so high 1 and low
                ' 5 give 4294967301.
                entry.Size = CLng(Fix(fd.nFileSizeLow)) + (CLng(Fix(fd.nFileSizeHigh)) << 32)
                files.Add(entry)
            Next

            ' A second pass fetches the contents by the same index order as the descriptors. A
            ' failed fetch only sets that file's Content to Nothing, and the remaining files are
            ' still processed.
            For fdx As Integer = 0 To files.Count - 1
                Try

                    Dim partdata As MemoryStream
                    ' fdx is passed as the FORMATETC lindex, so item n of the descriptor is paired
                    ' with contents item n.
                    partdata = CType(GetData(data, FileContents, fdx), MemoryStream)
                    files(fdx).Content = partdata

                    ' Service Pack für msg-Dateien
                    ' Umbenennen der msg-Dateien:
                    ' Name_SenderVorSpace_Tag_Uhrzeit des Empfangs.msg

                    Try
                        ' A .msg file is renamed to base_Sender_timestamp.msg, with the received
                        ' time formatted as yyyyMMdd_HHmmss and the directory part kept;
                        ' Report.msg from sender S becomes Report_S_<timestamp>.msg.
                        If files(fdx).Name.EndsWith(".msg", StringComparison.CurrentCultureIgnoreCase) Then
                            Dim omsg As New VirtualFileDataObject.OutlookStorage.Message(files(fdx).Content)
                            Dim Sender As String = omsg.From
                            Dim Tag As Date = omsg.ReceivedOn
                            ' Sender and received time are already copied into locals, so the
                            ' reader is disposed before the new name is built.
                            omsg.Dispose()
                            Dim fileNameReplace As String = files(fdx).Name
                            Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(fileNameReplace) & "_" & Sender & "_" & Format(Tag, "yyyyMMdd_HHmmss")
                            ' Only the combined base part goes through
                            ' ReplaceFileNameInvalidChars2; the directory and extension are added
                            ' back unchanged afterwards.
                            fileName = EvteVik.EvteVik.ReplaceFileNameInvalidChars2(fileName)
                            ' For a bare name GetDirectoryName gives an empty string, and Combine
                            ' then returns just the new file name.
                            files(fdx).Name = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(fileNameReplace), fileName & System.IO.Path.GetExtension(fileNameReplace))
                        End If

                    Catch ex As Exception
                        ' Bei einem Fehler die Originaldatei nehmen
                    End Try
                Catch ex As Exception
                    ' The entry keeps its Name and Size but has no Content, so anything that
                    ' writes it must check Content first.
                    files(fdx).Content = Nothing
                End Try
            Next

            ' The list always has cItems entries, in descriptor order, whether or not each Content
            ' was fetched.
            Return files
        Finally

            ' Runs on every exit, including exceptions. The returned Content streams are separate
            ' MemoryStreams built by GetData, not views of this block.
            Marshal.FreeHGlobal(pFGD)
        End Try
    End Function

    ''' <summary>
    ''' Copies in 8192-byte chunks until Read returns 0. It starts at input's current position and
    ''' neither rewinds nor closes either stream.
    ''' </summary>
    Public Shared Sub CopyStream(input As Stream, output As Stream)
        Dim bytes = New Byte(8191) {}

        Dim count As Integer = input.Read(bytes, 0, bytes.Length)
        While count > 0
            output.Write(bytes, 0, count)
            count = input.Read(bytes, 0, bytes.Length)
        End While
    End Sub

    ''' <summary>
    ''' Checks if the data object contains file group descriptor data
    ''' </summary>
    ''' <param name="data">The data object</param>
    ''' <returns>True if it can be decoded, otherwise false</returns>
    Public Shared Function CanDecodeW(data As System.Windows.Forms.IDataObject) As Boolean

        ' Both formats must be present, because DecodeW reads names from the descriptor and bytes
        ' from FileContents.
        Return data.GetDataPresent(FileGroupDescriptorW) AndAlso data.GetDataPresent(FileContents)
    End Function

    ''' <summary>
    ''' Takes outlook file group descriptor formatted data and returns the files it contains ANSI Version
    ''' </summary>
    ''' <param name="data"></param>
    Public Shared Function DecodeA(data As System.Windows.Forms.IDataObject) As List(Of File)

        Dim pFGD As IntPtr = IntPtr.Zero
        Try

            Dim fgd = DirectCast(data.GetData(FileGroupDescriptorA), MemoryStream)

            ' Same buffer handling as DecodeW: exactly Length bytes, read once, then the stream is
            ' closed.
            Dim bytes(CInt(fgd.Length - 1)) As Byte
            Call fgd.Read(bytes, 0, bytes.Length)
            Call fgd.Close()

            Dim is64bit As Boolean = Is64BitApp()
            Dim filename As String = ""
            ' The 64-bit name is read once from the managed byte buffer before the loop, and it is
            ' used only for the first item.
            If is64bit Then
                Dim fn As New System.Text.StringBuilder("")
                ' Offset 76 is 72 bytes past the 4-byte count, matching the 36-character skip in
                ' DecodeW. Each byte up to the first 0 becomes the char with the same code through
                ' Convert.ToChar, with no code page applied.
                Dim ix As Integer = 76
                While bytes(ix) <> 0
                    fn.Append(Convert.ToChar(bytes(ix)))
                    ix += 1
                End While
                filename = fn.ToString()
            End If

            pFGD = Marshal.AllocHGlobal(bytes.Length)
            Marshal.Copy(bytes, 0, pFGD, bytes.Length)
            Dim gd = DirectCast(Marshal.PtrToStructure(pFGD, GetType(NativeMethods.FILEGROUPDESCRIPTORA)), NativeMethods.FILEGROUPDESCRIPTORA)

            Dim files = New List(Of File)()
            ' The descriptors again start 4 bytes in. The stride is the marshalled size of
            ' FILEDESCRIPTORA, whose ANSI name takes 260 bytes rather than 520.
            Dim pFD As IntPtr = New IntPtr(pFGD.ToInt64() + Marshal.SizeOf(GetType(UInteger)))
            For i As Integer = 0 To CInt(gd.cItems) - 1
                Dim fd = DirectCast(Marshal.PtrToStructure(pFD, GetType(NativeMethods.FILEDESCRIPTORA)), NativeMethods.FILEDESCRIPTORA)
                pFD = New IntPtr(pFD.ToInt64() + Marshal.SizeOf(fd))

                Dim entry = New File()
                entry.Name = fd.cFileName
                ' Because And does not short-circuit, both sides are evaluated, but only entry 0
                ' takes the raw name; later entries keep cFileName even in a 64-bit process.
                If is64bit And i = 0 Then
                    entry.Name = filename
                End If
                entry.Size = CLng(Fix(fd.nFileSizeLow)) + (CLng(Fix(fd.nFileSizeHigh)) << 32)
                files.Add(entry)
            Next

            For fdx As Integer = 0 To files.Count - 1
                Try

                    Dim partdata As MemoryStream
                    ' Same per-index fetch as in DecodeW; on failure the catch at the end sets
                    ' Content to Nothing.
                    partdata = CType(GetData(data, FileContents, fdx), MemoryStream)

                    files(fdx).Content = partdata

                    ' Service Pack für msg-Dateien
                    ' Umbenennen der msg-Dateien:
                    ' Name_SenderVorSpace_Tag_Uhrzeit des Empfangs.msg

                    Try
                        ' Same .msg renaming rule as DecodeW, and a failure inside it leaves the
                        ' name as it was.
                        If files(fdx).Name.EndsWith(".msg", StringComparison.CurrentCultureIgnoreCase) Then
                            Dim omsg As New VirtualFileDataObject.OutlookStorage.Message(files(fdx).Content)
                            Dim Sender As String = omsg.From
                            Dim Tag As Date = omsg.ReceivedOn
                            omsg.Dispose()
                            Dim fileNameReplace As String = files(fdx).Name
                            Dim newFileName As String = System.IO.Path.GetFileNameWithoutExtension(fileNameReplace) & "_" & Sender & "_" & Format(Tag, "yyyyMMdd_HHmmss")
                            newFileName = EvteVik.EvteVik.ReplaceFileNameInvalidChars2(newFileName)
                            files(fdx).Name = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(fileNameReplace), newFileName & System.IO.Path.GetExtension(fileNameReplace))
                        End If

                    Catch ex As Exception
                        ' Bei einem Fehler die Originaldatei nehmen
                    End Try
                Catch ex As Exception
                    files(fdx).Content = Nothing
                End Try
            Next


            Return files
        Finally

            Marshal.FreeHGlobal(pFGD)
        End Try
    End Function

    ''' <summary>
    ''' Checks if the data object contains file group descriptor data, ANSI version
    ''' </summary>
    ''' <param name="data">The data object</param>
    ''' <returns>True if it can be decoded, otherwise false</returns>
    Public Shared Function CanDecodeA(data As System.Windows.Forms.IDataObject) As Boolean

        ' ANSI counterpart of CanDecodeW, which CanDecode consults only when the Unicode check
        ' fails.
        Return data.GetDataPresent(FileGroupDescriptorA) AndAlso data.GetDataPresent(FileContents)
    End Function

    ''' <summary>
    ''' Extracts actual data from the data object
    ''' </summary>
    ''' <param name="data">The data object</param>
    ''' <param name="format">The format to retreive</param>
    ''' <param name="index">The object index to access</param>
    ''' <returns>A memory stream containing the data this function returns, the caller must cleanup</returns>
    Public Shared Function GetData(data As System.Windows.Forms.IDataObject, format As String, index As Integer) As MemoryStream
        ' Builds a FORMATETC for one item of the named format. cfFormat is a 16-bit field, so the
        ' registered id is wrapped by CShortX: id 49317 (0xC0A5) becomes -16219.
        Dim fmtEtc As FORMATETC = New FORMATETC()
        fmtEtc.cfFormat = CShortX(DataFormats.GetFormat(format).Id)
        fmtEtc.dwAspect = DVASPECT.DVASPECT_CONTENT
        fmtEtc.lindex = index
        fmtEtc.ptd = New IntPtr(0)
        ' Several medium types are accepted; the source picks one and reports it in medium.tymed,
        ' which the Select below switches on.
        fmtEtc.tymed = TYMED.TYMED_HGLOBAL Or TYMED.TYMED_ISTREAM Or TYMED.TYMED_ISTORAGE       ' Some data sources have TYMED_HGLOBAL but can not return their content as AHGLOBAL (excel for example)

        Dim medium As STGMEDIUM = New STGMEDIUM()
        medium = New STGMEDIUM()

        ' Calls the COM GetData directly so that lindex is honoured. A failing HRESULT surfaces as
        ' an exception, which DecodeW and DecodeA catch per file.
        CType(data, ComTypes.IDataObject).GetData(fmtEtc, medium)
        Select Case medium.tymed
            Case TYMED.TYMED_ISTREAM
                Dim comStream As IStream = Nothing
                ' Wraps the stream pointer in a runtime callable wrapper, then releases the raw
                ' reference that the medium held.
                comStream = DirectCast(Marshal.GetObjectForIUnknown(medium.unionmember), IStream)
                Marshal.Release(medium.unionmember)
                Dim stat As ComTypes.STATSTG = New ComTypes.STATSTG()
                comStream.Stat(stat, 0)

                ' Stat supplies the whole stream length; CInt limits it to Integer range, and a
                ' size of 0 yields an empty array.
                Dim bytes(CInt(stat.cbSize) - 1) As Byte

                ' A single Read of the full length is made. IntPtr.Zero for the byte-count pointer
                ' means the count read is not reported.
                comStream.Read(bytes, bytes.Length, IntPtr.Zero)

                Return New MemoryStream(bytes)
            Case TYMED.TYMED_HGLOBAL
                ' Reaches through reflection into the non-public innerData field and its
                ' GetDataFromHGLOBAL method. This only works when data is a Windows Forms data
                ' object that has these members.
                Dim innerdata As Object = data.[GetType]().GetField("innerData", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).GetValue(data)
                Return CType(innerdata.[GetType]().GetMethod("GetDataFromHGLOBAL", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).Invoke(innerdata, New Object() {format, medium.unionmember}), MemoryStream)

            ' Copies the source storage into a new compound file built on memory-backed lock
            ' bytes, then returns the raw bytes of that file as one stream.
            Case TYMED.TYMED_ISTORAGE
                Dim rootStorage As NativeMethods.IStorage = Nothing
                Dim fileStorage As NativeMethods.IStorage = Nothing
                Dim lockBytes As NativeMethods.ILockBytes = Nothing

                Try
                    rootStorage = DirectCast(Marshal.GetObjectForIUnknown(medium.unionmember), NativeMethods.IStorage)
                    Marshal.Release(medium.unionmember)

                    ' fDeleteOnRelease True ties the underlying HGLOBAL to lockBytes, so releasing
                    ' lockBytes in the Finally block frees the memory.
                    lockBytes = NativeMethods.CreateILockBytesOnHGlobal(IntPtr.Zero, True)
                    fileStorage = NativeMethods.StgCreateDocfileOnILockBytes(lockBytes, 4114, 0)
                    ' No IIDs or names are excluded, so every element of rootStorage is copied
                    ' into fileStorage.
                    rootStorage.CopyTo(0, Nothing, IntPtr.Zero, fileStorage)
                    ' Flush and Commit both come before Stat and ReadAt, so the lock bytes hold
                    ' the copied storage when their size and content are read.
                    lockBytes.Flush()
                    fileStorage.Commit(0)

                    Dim stat As ComTypes.STATSTG = New ComTypes.STATSTG()
                    ' A flag of 1 tells Stat to leave out the name; only cbSize is needed.
                    lockBytes.Stat(stat, 1)
                    Dim bytes(CInt(stat.cbSize) - 1) As Byte
                    ' Reads the whole image from offset 0. Nothing is passed for the read count,
                    ' so it is not returned.
                    lockBytes.ReadAt(0, bytes, bytes.Length, Nothing)
                    Return New MemoryStream(bytes)
                Finally
                    ' All three wrappers are released on every exit from this branch, after the
                    ' bytes have been copied into the returned MemoryStream.
                    Marshal.ReleaseComObject(fileStorage)
                    Marshal.ReleaseComObject(lockBytes)
                    Marshal.ReleaseComObject(rootStorage)
                End Try

            Case Else
                ' Any other medium type yields Nothing, and DecodeW and DecodeA then store Nothing
                ' as that file's Content.
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Converts a integer to a short with wrapping
    ''' </summary>
    ''' <param name="intValue">the value to wrap</param>
    ''' <returns>The wrapped value</returns>
    Private Shared Function CShortX(intValue As Integer) As Short
        ' Values from -32768 to 32767 pass straight through. Otherwise 65536 is subtracted and
        ' tried again, so 49317 gives -16219. If the value is still out of range, CType throws an
        ' OverflowException.
        Dim shortValue As Short = 0
        If Short.TryParse(intValue, shortValue) Then
            Return shortValue
        End If
        intValue -= &H10000
        If Short.TryParse(intValue, shortValue) Then
            Return shortValue
        End If

        Return CType(intValue, Short)
    End Function

    Private Shared Function Is64BitApp() As Boolean

        ' Reflects the bitness of the running process rather than of the operating system.
        Return (Marshal.SizeOf(GetType(IntPtr)) = 8)         ' 8 Byte = (x64) ; 4Byte = (x86)

    End Function

    Public Shared Function CanDecodeFileDrop(data As System.Windows.Forms.IDataObject) As Boolean

        ' FileDrop carries ordinary file paths rather than descriptor-based contents.
        Return data.GetDataPresent("FileDrop")
    End Function

    ''' <summary>
    ''' The order sets the priority: FileDrop wins even when descriptor formats are present, and
    ''' Unicode is preferred over ANSI.
    ''' </summary>
    Public Shared Function CanDecode(data As System.Windows.Forms.IDataObject) As enumDecode
        If CanDecodeFileDrop(data) Then
            Return enumDecode.DropFile
        End If
        If CanDecodeW(data) Then
            Return enumDecode.DecodeW
        End If
        If CanDecodeA(data) Then
            Return enumDecode.DecodeA
        End If

        Return enumDecode.No
    End Function

    ''' <summary>
    ''' Layouts and COM declarations used by GetData and by the two decoders.
    ''' </summary>
    Private Class NativeMethods
        ''' <summary>
        ''' Represents the POINTL native structure
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public NotInheritable Class POINTL
            Public x As Integer
            Public y As Integer
        End Class

        ''' <summary>
        ''' Represents the SIZEL native structure
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public NotInheritable Class SIZEL
            Public cx As Integer
            Public cy As Integer
        End Class

        ''' <summary>
        ''' Represents the FILEGROUPDESCRIPTOR native structure for ANSI
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public NotInheritable Class FILEGROUPDESCRIPTORA
            ''' <summary>
            ''' Only the count is declared; the descriptors after it are read separately by stepping
            ''' a pointer.
            ''' </summary>
            Public cItems As UInteger
        End Class

        ''' <summary>
        ''' Represents the FILEDESCRIPTOR native structure for ANSI
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public NotInheritable Class FILEDESCRIPTORA
            ''' <summary>
            ''' Field order follows the native descriptor, with nFileSizeHigh before nFileSizeLow.
            ''' The default Ansi charset makes cFileName a fixed 260-byte field.
            ''' </summary>
            Public dwFlags As UInteger
            Public clsid As Guid
            Public sizel As SIZEL
            Public pointl As POINTL
            Public dwFileAttributes As UInteger
            Public ftCreationTime As ComTypes.FILETIME
            Public ftLastAccessTime As ComTypes.FILETIME
            Public ftLastWriteTime As ComTypes.FILETIME
            Public nFileSizeHigh As UInteger
            Public nFileSizeLow As UInteger
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
            Public cFileName As String
        End Class

        ''' <summary>
        ''' Represents the FILEGROUPDESCRIPTOR native structure for Unicode
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public NotInheritable Class FILEGROUPDESCRIPTORW
            ''' <summary>
            ''' Same header as the ANSI version; CharSet has no effect on a lone UInteger.
            ''' </summary>
            Public cItems As UInteger
        End Class

        ''' <summary>
        ''' Represents the FILEDESCRIPTOR native structure for Unicode
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public NotInheritable Class FILEDESCRIPTORW
            ''' <summary>
            ''' Unicode layout, so cFileName occupies 520 bytes, which changes the stride computed
            ''' in DecodeW.
            ''' </summary>
            Public dwFlags As UInteger
            Public clsid As Guid
            Public sizel As SIZEL
            Public pointl As POINTL
            Public dwFileAttributes As UInteger
            Public ftCreationTime As ComTypes.FILETIME
            Public ftLastAccessTime As ComTypes.FILETIME
            Public ftLastWriteTime As ComTypes.FILETIME
            Public nFileSizeHigh As UInteger
            Public nFileSizeLow As UInteger
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
            Public cFileName As String
        End Class

        ''' <summary>
        ''' With InterfaceIsIUnknown, calls dispatch by vtable slot, so the order of these methods
        ''' must stay exactly as declared.
        ''' </summary>
        <ComImport(), Guid("0000000A-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Public Interface ILockBytes

            Sub ReadAt(<[In](), MarshalAs(UnmanagedType.U8)> ulOffset As Long, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> pv As Byte(), <[In](), MarshalAs(UnmanagedType.U4)> cb As Integer, <Out(), MarshalAs(UnmanagedType.LPArray)> pcbRead As Integer())

            Sub WriteAt(<[In](), MarshalAs(UnmanagedType.U8)> ulOffset As Long, pv As IntPtr, <[In](), MarshalAs(UnmanagedType.U4)> cb As Integer, <Out(), MarshalAs(UnmanagedType.LPArray)> pcbWritten As Integer())

            Sub Flush()

            Sub SetSize(<[In](), MarshalAs(UnmanagedType.U8)> cb As Long)

            Sub LockRegion(<[In](), MarshalAs(UnmanagedType.U8)> libOffset As Long, <[In](), MarshalAs(UnmanagedType.U8)> cb As Long, <[In](), MarshalAs(UnmanagedType.U4)> dwLockType As Integer)

            Sub UnlockRegion(<[In](), MarshalAs(UnmanagedType.U8)> libOffset As Long, <[In](), MarshalAs(UnmanagedType.U8)> cb As Long, <[In](), MarshalAs(UnmanagedType.U4)> dwLockType As Integer)

            Sub Stat(<Out()> ByRef pstatstg As ComTypes.STATSTG, <[In](), MarshalAs(UnmanagedType.U4)> grfStatFlag As Integer)

        End Interface

        ''' <summary>
        ''' The same slot-order rule applies. GetData only calls CopyTo and Commit, but every
        ''' earlier member has to stay to keep those slots correct.
        ''' </summary>
        <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("0000000B-0000-0000-C000-000000000046")>
        Public Interface IStorage
            Function CreateStream(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsName As String, <[In](), MarshalAs(UnmanagedType.U4)> grfMode As Integer, <[In](), MarshalAs(UnmanagedType.U4)> reserved1 As Integer, <[In](), MarshalAs(UnmanagedType.U4)> reserved2 As Integer) As <MarshalAs(UnmanagedType.Interface)> IStream

            Function OpenStream(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsName As String, reserved1 As IntPtr, <[In](), MarshalAs(UnmanagedType.U4)> grfMode As Integer, <[In](), MarshalAs(UnmanagedType.U4)> reserved2 As Integer) As <MarshalAs(UnmanagedType.Interface)> IStream

            Function CreateStorage(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsName As String, <[In](), MarshalAs(UnmanagedType.U4)> grfMode As Integer, <[In](), MarshalAs(UnmanagedType.U4)> reserved1 As Integer, <[In](), MarshalAs(UnmanagedType.U4)> reserved2 As Integer) As <MarshalAs(UnmanagedType.Interface)> IStorage

            Function OpenStorage(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsName As String, pstgPriority As IntPtr, <[In](), MarshalAs(UnmanagedType.U4)> grfMode As Integer, snbExclude As IntPtr, <[In](), MarshalAs(UnmanagedType.U4)> reserved As Integer) As <MarshalAs(UnmanagedType.Interface)> IStorage

            Sub CopyTo(ciidExclude As Integer, <[In](), MarshalAs(UnmanagedType.LPArray)> pIIDExclude As Guid(), snbExclude As IntPtr, <[In](), MarshalAs(UnmanagedType.Interface)> stgDest As IStorage)

            Sub MoveElementTo(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsName As String, <[In](), MarshalAs(UnmanagedType.Interface)> stgDest As IStorage, <[In](), MarshalAs(UnmanagedType.BStr)> pwcsNewName As String, <[In](), MarshalAs(UnmanagedType.U4)> grfFlags As Integer)

            Sub Commit(grfCommitFlags As Integer)

            Sub Revert()

            Sub EnumElements(<[In](), MarshalAs(UnmanagedType.U4)> reserved1 As Integer, reserved2 As IntPtr, <[In](), MarshalAs(UnmanagedType.U4)> reserved3 As Integer, <MarshalAs(UnmanagedType.Interface)> ByRef ppVal As Object)

            Sub DestroyElement(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsName As String)

            Sub RenameElement(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsOldName As String, <[In](), MarshalAs(UnmanagedType.BStr)> pwcsNewName As String)

            Sub SetElementTimes(<[In](), MarshalAs(UnmanagedType.BStr)> pwcsName As String, <[In]> pctime As ComTypes.FILETIME, <[In]> patime As ComTypes.FILETIME, <[In]> pmtime As ComTypes.FILETIME)

            Sub SetClass(<[In]> ByRef clsid As Guid)

            Sub SetStateBits(grfStateBits As Integer, grfMask As Integer)

            Sub Stat(<Out()> ByRef pStatStg As ComTypes.STATSTG, grfStatFlag As Integer)

        End Interface

        <DllImport("kernel32.dll")>
        Private Shared Function GlobalLock(hMem As IntPtr) As IntPtr

        End Function

        ''' <summary>
        ''' PreserveSig False turns a failing HRESULT into an exception and returns the final out
        ''' parameter as the function result.
        ''' </summary>
        <DllImport("ole32.dll", PreserveSig:=False)>
        Public Shared Function CreateILockBytesOnHGlobal(hGlobal As IntPtr, fDeleteOnRelease As Boolean) As ILockBytes

        End Function

        <DllImport("OLE32.DLL", CharSet:=CharSet.Auto, PreserveSig:=False)>
        Public Shared Function GetHGlobalFromILockBytes(pLockBytes As ILockBytes) As IntPtr

        End Function

        <DllImport("OLE32.DLL", CharSet:=CharSet.Unicode, PreserveSig:=False)>
        Public Shared Function StgCreateDocfileOnILockBytes(plkbyt As ILockBytes, grfMode As UInteger, reserved As UInteger) As IStorage

        End Function

    End Class

    ''' <summary>
    ''' Holder for one decoded item: Name and Size come from the descriptor, and Content from
    ''' GetData, or Nothing if that failed.
    ''' </summary>
    Public Class File

        ''' <summary>
        ''' The filename of this virtual file
        ''' </summary>
        Private m_Name As String

        ''' <summary>
        ''' The virtual file size
        ''' </summary>
        Private m_Size As Long

        ''' <summary>
        ''' The content of this virtual file
        ''' </summary>
        Private m_Content As Stream

        ''' <summary>
        ''' The filename of this virtual file
        ''' </summary>
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' The virtual file size
        ''' </summary>
        Public Property Size() As Long
            Get
                Return m_Size
            End Get
            Set(value As Long)
                m_Size = value
            End Set
        End Property

        ''' <summary>
        ''' The content of this virtual file
        ''' </summary>
        Public Property Content() As Stream
            Get
                Return m_Content
            End Get
            Set(value As Stream)
                m_Content = value
            End Set
        End Property

        ''' <summary>
        ''' Copies a stream to another
        ''' </summary>
        ''' <param name="input">The input stream</param>
        ''' <param name="output">The output stream</param>
        Private Shared Sub CopyStream(input As Stream, output As Stream)
            ' Copies in 32768-byte chunks from Content's current position; a Read of zero or less
            ' ends the loop.
            Dim bytes = New Byte(32767) {}

            While True
                Dim count As Integer = input.Read(bytes, 0, bytes.Length)
                If count <= 0 Then
                    Exit While
                End If
                output.Write(bytes, 0, count)
            End While
        End Sub

        ''' <summary>
        ''' Writes this virtual file to the specified directory
        ''' </summary>
        ''' <param name="directory">The directory to write to</param>
        ''' <returns>The written full path</returns>
        Public Function Write(directory As String) As String
            ' Name can carry a relative directory, for example from the .msg rename, and
            ' File.Create does not create missing folders.
            Dim fullPath As String = IO.Path.Combine(directory, Name)

            Dim basePath As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(directory), ".", directory))
            ' The trailing separator stops a sibling from matching: with base C:\out, the path
            ' C:\outside\x fails the StartsWith test.
            basePath = basePath.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            ' GetFullPath resolves .. segments and rooted names, so the test below sees the real
            ' target.
            Dim resolvedPath As String = IO.Path.GetFullPath(fullPath)
            If Not resolvedPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
                Throw New IOException("The file name '" & Name & "' points outside the target directory.")
            End If

            Using target = System.IO.File.Create(fullPath)
                CopyStream(Content, target)
            End Using

            Return fullPath
        End Function
        Public Function WriteAs(dest As String) As String
            ' Writes to dest exactly as given, with no base-directory test; File.Create overwrites
            ' an existing file.
            Using target = System.IO.File.Create(dest)
                CopyStream(Content, target)
            End Using

            Return dest
        End Function
    End Class
End Class
