' Describes an external program launched as a plugin. It holds the same display data as a DLL
' plugin plus the executable file, a template, a window style and a call mode. Instances are
' filled from rows of the add-in table, with each key prefixed by PluginExe_. Each instance owns
' its icon bitmap until it is disposed.
Imports System.IO
Imports MelneNorSettings

Public Class PluginExeInfo
    Implements IDisposable, PluginIface.IPluginExeInfo

    Property Key As String = "" Implements PluginIface.IPluginExeInfo.Key
    Property Path As String = "" Implements PluginIface.IPluginExeInfo.Path
    Property Caption As String = "" Implements PluginIface.IPluginExeInfo.Caption
    Private _Show As String = "0"
    ''' <summary>
    ''' Show is held as text and converted with CShort on each read, so the value must fit a Short;
    ''' "4" reads as 4.
    ''' </summary>
    Property Show As Short Implements PluginIface.IPluginExeInfo.Show
        Get
            Return CShort(_Show)
        End Get
        Set(value As Short)
            _Show = CStr(value)
        End Set
    End Property
    Property Extensions As String = "" Implements PluginIface.IPluginExeInfo.Extensions
    Property Image As Bitmap = New Bitmap(16, 16) Implements PluginIface.IPluginExeInfo.Image
    Property Parameter As String = "" Implements PluginIface.IPluginExeInfo.Parameter
    Property FullFile As String = "" Implements PluginIface.IPluginExeInfo.FullFile
    Property Template As String = "" Implements PluginIface.IPluginExeInfo.Template
    ''' <summary>
    ''' WinStyle and CallMode stay 0 when the row leaves them DBNull.
    ''' </summary>
    Property WinStyle As Short = 0 Implements PluginIface.IPluginExeInfo.WinStyle
    Property CallMode As Short = 0 Implements PluginIface.IPluginExeInfo.CallMode

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Columns are copied only when they are not DBNull. Every listed column, including FullFile,
    ''' Template, WinStyle and CallMode, must exist in the row.
    ''' </summary>
    Public Sub New(ByVal dr As DataRow)
        If Not IsDBNull(dr("Key")) Then
            ' The stored key gets the PluginExe_ prefix, so a row key of Calc becomes
            ' PluginExe_Calc.
            _Key = "PluginExe_" & dr("Key")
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
            ' Disposes the default blank bitmap before the decoded icon replaces it.
            If _Image IsNot Nothing Then _Image.Dispose()
            _Image = img
        End If
        If Not IsDBNull(dr("Parameter")) Then
            _Parameter = dr("Parameter")
        End If
        If Not IsDBNull(dr("FullFile")) Then
            _FullFile = dr("FullFile")
        End If
        If Not IsDBNull(dr("Template")) Then
            _Template = dr("Template")
        End If
        If Not IsDBNull(dr("WinStyle")) Then
            _WinStyle = dr("WinStyle")
        End If
        If Not IsDBNull(dr("CallMode")) Then
            _CallMode = dr("CallMode")
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases the image on the first call only; later calls find disposedValue set.
        If Not Me.disposedValue Then
            If _Image IsNot Nothing Then _Image.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose, PluginIface.IPluginExeInfo.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in dieser Überladung Dispose(disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
