' Stand-in for the Mazatrol viewer (MazatrolViewer.exe), the host program that PluginExeMazatrol starts with
' -p "<program>" -l <language> -u <unit>. It shows nothing: it writes the program's HTML sheet beside the program
' (same name, .html), a table of what it knows of the file: its program number (the file name) and its date.
Imports System.IO
Imports System.Net

Module Viewer

  Sub Main(ByVal args As String())
    Dim i As Integer = Array.IndexOf(args, "-p")
    If i < 0 OrElse i + 1 >= args.Length OrElse Not File.Exists(args(i + 1)) Then Return
    Dim strFile As String = args(i + 1)
    Dim strName As String = WebUtility.HtmlEncode(Path.GetFileNameWithoutExtension(strFile))
    File.WriteAllText(Path.ChangeExtension(strFile, ".html"),
      "<html><head><title>" & strName & "</title></head><body><table>" & Environment.NewLine &
      "<tr><th>ProgramNumber</th><td>" & strName & "</td></tr>" & Environment.NewLine &
      "<tr><th>LastEditDate</th><td>" & File.GetLastWriteTime(strFile).ToString("yyyy-MM-dd HH:mm:ss") & "</td></tr>" & Environment.NewLine &
      "</table></body></html>" & Environment.NewLine)
  End Sub

End Module
