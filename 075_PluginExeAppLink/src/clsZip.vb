Imports System.IO.Compression
Imports System.IO

Public Class clsZip

    ''' <summary>
    ''' Füllt die Zip-Datei mit oder ersetzt die Datei
    ''' </summary>
    Public Shared Sub ZipFileAppend(zipPath As String, fileToZip As String)
        Try
            'Datei anhängen
            If File.Exists(zipPath) = True Then
                Using archive As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Update) ' öffnet zip
                    ' Entries are keyed by file name alone, so same-named files from different
                    ' folders replace each other.
                    Dim existing As ZipArchiveEntry = archive.GetEntry(Path.GetFileName(fileToZip)) 'löscht Datei, falls bereits vorhanden
                    If existing IsNot Nothing Then
                        ' Deleting first keeps the archive from holding two entries with one name.
                        existing.Delete()
                    End If
                    archive.CreateEntryFromFile(fileToZip, Path.GetFileName(fileToZip)) ' fügt Datei hinzu
                End Using
            Else
                Using archive As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Create) 'Neue Zip-Datei anlegen
                    archive.CreateEntryFromFile(fileToZip, Path.GetFileName(fileToZip))
                End Using
            End If
        Catch ex As Exception
            ' Errors are not rethrown, so callers cannot tell the file was not added.
            MsgBox(ex.ToString, vbCritical + vbSystemModal)
        End Try
    End Sub

End Class
