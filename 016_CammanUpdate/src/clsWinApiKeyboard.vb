' Reports whether a key is held down or toggled on by calling the Win32 GetKeyState function. The
' private GetKeyState decodes its short result into KeyStates flags, and both public checks read
' their one flag from that.
Imports System.Security.Permissions

Public MustInherit Class clsWinApiKeyboard

    #Region "Aufzählungstyp KeyStates"


    <Flags()>
    Private Enum KeyStates
        None = 0
        Down = 1
        Toggled = 2
    End Enum

#End Region

    Private Shared Function GetKeyState(key As Keys) As KeyStates

        Dim ks As KeyStates = KeyStates.None
        Dim state As Short = NativeMethods.GetKeyState(CInt(key))

        ' The high bit (&H8000) is set while the key is down, and the low bit is set while a
        ' toggle key such as Caps Lock is on.
        If (state And &H8000) = &H8000 Then ks = ks Or KeyStates.Down
        If (state And 1) = 1 Then ks = ks Or KeyStates.Toggled
        Return ks
    End Function

    Public Shared Function IsKeyDown(key As Keys) As Boolean
        ' Masking keeps only the Down flag, so a key that is both down and toggled still returns
        ' True.
        Return KeyStates.Down = (GetKeyState(key) And KeyStates.Down)
    End Function

    Public Shared Function IsKeyToggled(key As Keys) As Boolean
        Return KeyStates.Toggled = (GetKeyState(key) And KeyStates.Toggled)
    End Function

    NotInheritable Class NativeMethods

        Public Sub New()
        End Sub

        <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, ExactSpelling:=True)> _
        Friend Shared Function GetKeyState(keyCode As Integer) As Short
        End Function
    End Class

End Class
