' Writes diagnostic output beneath a per-firm-code folder of a base path. WriteEntry appends a
' timestamped line to a single events log, while WriteFile saves a byte buffer as a new file named
' from a timestamp. Passing Nothing as the base path turns both writers off, since each checks
' Enabled first. GetPathName creates the folder on demand, and every exception is swallowed so
' that logging never disrupts the caller.
Imports System.IO
Imports System.Text

Namespace LicenseManager
    Public Class Logging
        Private _BaseLogPath As String
        Private _FirmCode As UInt32

        ''' <summary>
        ''' Timestamps have one-second resolution, so two calls in the same second with the same
        ''' container and extension get the same name, and the later write replaces the earlier
        ''' file.
        ''' </summary>
        Private _FileNameFormat As String = "{0,4:0000}{1,2:00}{2,2:00}-{3,2:00}{4,2:00}{5,2:00}-{6}.{7}"
        Private _LogEntryFormat As String = "{0,4:0000}{1,2:00}{2,2:00}-{3,2:00}{4,2:00}{5,2:00}: {6}" & vbNewLine
        Private _LogFileName As String = "events.log"

        Public Sub New(sBaseLogPath As String, iFirmCode As UInt32)
            Me._BaseLogPath = sBaseLogPath
            Me._FirmCode = iFirmCode
        End Sub

        Public Sub WriteFile(sFileExtension As String, xFileContext As Byte(), oCmContainer As CmContainer)
            If Me.Enabled Then
                Try
                    Dim sPathName As String = Me.GetPathName
                    Dim dtNow As DateTime = DateTime.Now
                    ' The container goes into the file name through its string form.
                    Dim sFileName As String = String.Format(Me._FileNameFormat, dtNow.Year, dtNow.Month, dtNow.Day, dtNow.Hour, dtNow.Minute, dtNow.Second, oCmContainer, sFileExtension)

                    File.WriteAllText(String.Format("{0}\{1}", sPathName, sFileName), Encoding.UTF8.GetString(xFileContext))
                Catch ex As Exception
                End Try
            End If
        End Sub

        Public Sub WriteEntry(sMessage As String)
            If Me.Enabled Then
                Try
                    Dim sPathName As String = Me.GetPathName
                    Dim sFileName As String = String.Format("{0}\{1}", sPathName, Me._LogFileName)

                    Dim dtNow As DateTime = DateTime.Now
                    Dim sLogText As String = String.Format(Me._LogEntryFormat, dtNow.Year, dtNow.Month, dtNow.Day, dtNow.Hour, dtNow.Minute, dtNow.Second, sMessage)

                    File.AppendAllText(sFileName, sLogText)
                Catch ex As Exception
                End Try
            End If
        End Sub

        Private Function Enabled() As Boolean
            Return (Me._BaseLogPath IsNot Nothing)
        End Function

        Private Function GetPathName() As String
            ' The firm code is appended as a decimal folder name, which is created on first use.
            Dim sPathName As String = String.Format("{0}\{1}", Me._BaseLogPath, Me._FirmCode)
            If Not Directory.Exists(sPathName) Then
                Directory.CreateDirectory(sPathName)
            End If
            Return sPathName
        End Function
    End Class
End Namespace
