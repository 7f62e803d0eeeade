' Describes a plugin DLL for display: key, path, caption, visibility flag, file extensions, icon
' and parameter. An instance either keeps its defaults or is filled from a data row. It owns its
' bitmap, which Dispose releases once.
Imports System.IO
Imports MelneNorSettings

Public Class PluginDllInfo
    Implements IDisposable, PluginIface.IPluginDllInfo

    Property Key As String = "" Implements PluginIface.IPluginDllInfo.Key
    Property Path As String = "" Implements PluginIface.IPluginDllInfo.Path
    Property Caption As String = "" Implements PluginIface.IPluginDllInfo.Caption
    ''' <summary>
    ''' Show is held as text and converted on every read, so a row value of "3" reads as 3 and
    ''' setting 5 stores "5".
    ''' </summary>
    Private _Show As String = "0"
    Property Show As Integer Implements PluginIface.IPluginDllInfo.Show
        Get
            Return CInt(_Show)
        End Get
        Set(value As Integer)
            _Show = CStr(value)
        End Set
    End Property
    Property Extensions As String = "" Implements PluginIface.IPluginDllInfo.Extensions
    ''' <summary>
    ''' Starts as a blank 16 by 16 bitmap, so Image is never Nothing before a row supplies one.
    ''' </summary>
    Property Image As Bitmap = New Bitmap(16, 16) Implements PluginIface.IPluginDllInfo.Image
    Property Parameter As String = "" Implements PluginIface.IPluginDllInfo.Parameter

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Each column is copied only when it is not DBNull, so missing values keep their defaults. The
    ''' row must still contain every named column, because DataRow throws for an unknown column
    ''' name.
    ''' </summary>
    Public Sub New(ByVal dr As DataRow)
        If Not IsDBNull(dr("Key")) Then
            _Key = dr("Key")
        End If
        If Not IsDBNull(dr("Path")) Then
            _Path = dr("Path")
        End If
        If Not IsDBNull(dr("Caption")) Then
            _Caption = dr("Caption")
        End If
        If Not IsDBNull(dr("Show")) Then
            _Show = dr("Show")
        End If
        If Not IsDBNull(dr("Extensions")) Then
            _Extensions = dr("Extensions")
        End If
        If Not IsDBNull(dr("Image")) Then
            Dim img As Bitmap = clsImage.BitmapFromByteArray(dr("Image"))
            ' Disposes the default bitmap before the decoded one replaces it, so the default is
            ' released rather than left behind.
            If _Image IsNot Nothing Then _Image.Dispose()
            _Image = img
        End If
        If Not IsDBNull(dr("Parameter")) Then
            _Parameter = dr("Parameter")
        End If
    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases the image on the first call only; later calls find disposedValue already set
        ' and do nothing more.
        If Not Me.disposedValue Then
            If _Image IsNot Nothing Then _Image.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose, PluginIface.IPluginDllInfo.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in dieser Überladung Dispose(disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
