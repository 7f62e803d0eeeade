Namespace My.Resources

  ''' <summary>
  ''' The program's resources: its default texts; it ships no icon of its own, so its window keeps the default one.
  ''' </summary>
  Friend Module Resources
    ''' <summary>
    ''' These are the fallback texts of the window title and buttons.
    ''' </summary>
    Friend Const frmMain_Text As String = "SAP -> CAMMAN -> TRUMPF CAM"
    Friend Const frmMain_Button1_Text As String = "Anhalten"
    Friend Const frmMain_Button2_Text As String = "Abbrechen"
    Friend Const Msg_Import01 As String = "SAP-Aufträge importieren"
    ''' <summary>
    ''' {0} and {1} are a running count and a total, and {2} is the item, as in "Datei 2 von 5: x".
    ''' </summary>
    Friend Const Msg_Import02 As String = "Datei {0} von {1}: {2}"
    Friend Const Msg_Remove01 As String = "Gebuchte Aufträge entfernen"
    Friend Const Msg_Remove02 As String = "Auftrag {0} entfernen"
    Friend Const Msg_Simulation01 As String = "Beispiele erzeugen"
    Friend Const Msg_Simulation02 As String = "Beispiel {0} von {1}: {2}"
    Friend Const Msg_Error01 As String = "Maschine {0}: {1}"
    ''' <summary>
    ''' vbCrLf splits the message into two lines.
    ''' </summary>
    Friend Const Msg_Stop As String = "Verarbeitung angehalten." & vbCrLf & "OK: fortsetzen, Abbrechen: Verarbeitung abbrechen."
    Friend Const Msg_Question As String = "Frage"
    Friend Const Msg_Finish As String = "Bearbeitung beendet"

    ''' <summary>
    ''' The getter always returns Nothing, so callers get no icon from here.
    ''' </summary>
    Friend ReadOnly Property icPlugin() As System.Drawing.Icon
      Get
        Return Nothing
      End Get
    End Property
  End Module

End Namespace
