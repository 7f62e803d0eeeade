Option Strict Off
Option Explicit On
Imports System.Reflection
Imports System.IO

#Region "Lizens"

#Region "QuaraTec"

''' <summary>
''' Wraps a license component that is loaded at run time from an encrypted file next to the
''' application. The constructor decrypts and creates it. Check, Msg and Info then call it
''' late-bound, which works because Option Strict is Off, and pass the product id from LstAddId and
''' the path from LicFile.
''' </summary>
Public Class clsGicLic

    ''' <summary>
    ''' Typed Object so its members are resolved at run time; it stays Nothing when GetDll could not
    ''' load the type.
    ''' </summary>
    Private _Dll As Object = Nothing
    ''' <summary>
    ''' Msg shows the component's dialog only when Check returns this many days or fewer.
    ''' </summary>
    Public MsgDays As Long = 14

    Public Sub New()
        Try
            ' GetDll catches its own errors, so a missing or unreadable file leaves _Dll as
            ' Nothing instead of making the constructor fail.
            Call GetDll()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private _lstAddId As List(Of String) = Nothing
    Public ReadOnly Property LstAddId As List(Of String)
        Get
            If IsNothing(_lstAddId) Then
                _lstAddId = New List(Of String)
                _lstAddId.Add(String.Format("{0}_{1}_{2}",
                                                      My.Application.Info.AssemblyName,
                                                      My.Application.Info.Version.Major,
                                                      My.Application.Info.Version.MajorRevision))
            End If
            Return _lstAddId
        End Get
    End Property

    Private _licFile As String = Nothing
    Private ReadOnly Property LicFile As String
        Get
            If IsNothing(_licFile) Then
                ' Cached after the first read; the file is named after the assembly and sits in
                ' the folder returned by ComDocsAppDir.
                _licFile = IO.Path.Combine(ComDocsAppDir(), My.Application.Info.AssemblyName & ".lic")
            End If
            Return _licFile
        End Get
    End Property

    Private _dllFile As String = Nothing
    Private ReadOnly Property DllFile As String
        Get
            If IsNothing(_dllFile) Then
                ' GetDll reads the ".dlx" file next to this path, and EncryptDll writes that file
                ' from this one.
                _dllFile = IO.Path.Combine(AppDir(), "GicLicX.dll")
            End If
            Return _dllFile
        End Get
    End Property

    Private Sub GetDll()
        Try
            ' Decrypt, load the bytes as an in-memory assembly and look up GicLicX.IFace; if the
            ' type is missing, CreateInstance throws and the Catch resets _Dll.
            Dim t As Type = Assembly.Load(Crypt.DecryptDlxToBytes(Path.ChangeExtension(DllFile, "dlx"))).GetType("GicLicX.IFace")
            _Dll = Activator.CreateInstance(t)
        Catch ex As Exception
            _Dll = Nothing
        End Try
    End Sub

    Public Function Check(Optional intAppId As Integer = 0) As Long
        Try
            Dim strAddId As String = LstAddId(intAppId)
            ' Any failure, such as _Dll being Nothing or an invalid intAppId, returns 0, which Msg
            ' reads as zero days left.
            Return _Dll.Check(strAddId, LicFile)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function Msg(hwnd As IntPtr, Optional intAppId As Integer = 0) As Long
        Try
            Dim strAddId As String = LstAddId(intAppId)
            Dim lngDaysLeft As Long = Check(intAppId)
            ' With MsgDays at 14, a result of 20 skips the dialog and returns 20, while a result
            ' of 5 shows it; if the component never loaded, Check gives 0 and the call below fails
            ' into the message box.
            If lngDaysLeft <= MsgDays Then
                _Dll.Msg(hwnd, strAddId, lngDaysLeft, LicFile, LstAddId)
                ' Checked again so the returned value reflects anything the dialog changed in the
                ' license file.
                lngDaysLeft = Check(intAppId)
            End If
            Return lngDaysLeft
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function

    Public Sub EncryptDll()
        Try
            Crypt.EncryptDll(DllFile)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Function Info(hwnd As IntPtr) As DialogResult
        Try
            Dim res As DialogResult = _Dll.Info(hwnd, LicFile, LstAddId)
            Return res
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ' None is returned when the component call fails, after the error has been shown.
            Return Windows.Forms.DialogResult.None
        End Try
    End Function


    ''' <summary>
    ''' Rijndael with default settings, with the same Password-derived bytes used as both key and
    ''' IV, so a .dlx decrypts only with the same table.
    ''' </summary>
    Private Class Crypt

        Private Shared ReadOnly Property Password As String
            Get
                Return StrToFromUnicodeBytes({
                    &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
                    &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0
                 })
            End Get
        End Property

        Private Shared Function StrToFromUnicodeBytes(bs As Byte()) As String
            Return System.Text.Encoding.Unicode.GetString(bs)
        End Function

        Public Shared Sub EncryptDll(inputFile As String)
            Try
                If Not File.Exists(inputFile) Then
                    Return
                End If
                Dim outputFile$ = Path.ChangeExtension(inputFile, "dlx")
                If File.Exists(outputFile) Then
                    ' Any old .dlx is removed before the new one is written.
                    File.Delete(outputFile)
                End If
                Dim key() As Byte
                key = New System.Text.UnicodeEncoding().GetBytes(Password)
                Using fsOut As New FileStream(outputFile, FileMode.Create)
                    Using RMCrypto As New Security.Cryptography.RijndaelManaged()
                        Using cs As New Security.Cryptography.CryptoStream(fsOut, RMCrypto.CreateEncryptor(key, key), Security.Cryptography.CryptoStreamMode.Write)
                            Using fsIn As New FileStream(inputFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                Dim data As Integer
                                ' Copies byte by byte; InlineAssignHelper stores each ReadByte
                                ' result in data and returns it, so the loop stops at -1 (end of
                                ' stream).
                                Do While (InlineAssignHelper(data, fsIn.ReadByte())) <> -1
                                    cs.WriteByte(CType(data, Byte))
                                Loop
                                fsIn.Close()
                            End Using
                            ' Closing the CryptoStream writes the final padded block, so it has to
                            ' happen before fsOut closes, and the nesting ensures that.
                            cs.Close()
                        End Using
                    End Using
                    fsOut.Close()
                End Using
                MsgBox(outputFile, MsgBoxStyle.Information, "Ready")
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End Sub

        ''' <summary>
        ''' Lets an assignment take place inside a Do While condition and hands back the assigned
        ''' value.
        ''' </summary>
        Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
            target = value
            Return value
        End Function

        Public Shared Function DecryptDlxToBytes(inputFile$) As Byte()
            If Not File.Exists(inputFile) Then
                ' A missing file returns Nothing, so Assembly.Load in GetDll fails and _Dll ends
                ' up Nothing.
                Return Nothing
            End If
            Dim key() As Byte
            key = New System.Text.UnicodeEncoding().GetBytes(Password)
            Dim bs As Byte() = Nothing
            Using fsIn As New FileStream(inputFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using RMCrypto As New Security.Cryptography.RijndaelManaged()
                    Using cs As New Security.Cryptography.CryptoStream(fsIn, RMCrypto.CreateDecryptor(key, key), Security.Cryptography.CryptoStreamMode.Read)
                        Using msOut As New MemoryStream()
                            Dim data As Integer
                            ' A wrong key or a damaged file throws here, and the exception
                            ' propagates to the caller.
                            Do While InlineAssignHelper(data, cs.ReadByte()) <> -1
                                msOut.WriteByte(CType(data, Byte))
                            Loop
                            bs = msOut.ToArray()
                            msOut.Close()
                        End Using
                        cs.Close()
                    End Using
                End Using
                fsIn.Close()
            End Using
            Return bs
        End Function

    End Class

End Class
#End Region

#End Region
