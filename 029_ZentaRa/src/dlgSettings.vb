' Lets the user edit a settings object built from clsGlobal.StA, shown in the GalsaRen1 control,
' and saves it only on Accept. On load it creates that object, localizes the icon, title and
' button images, restores location, size and label width from clsGlobal.StU, and then binds the
' object to the control. On every close it writes those three layout values back under keys built
' from the form's Name. Each handler catches its own errors and shows the message with the stack
' trace.
Option Strict On
Option Explicit On
Imports MelneNorSettings
Imports MelneNorResources
Imports MelneNor

Namespace ZentaRa
''' <summary> Der Dialog zur Einstellung der Programmparameter</summary>
Public Class dlgSettings
    Private _PGAllUserSettings As clsPGAllUsersSettings

    Private Sub Accept_Button_Click(sender As Object, e As EventArgs) Handles Accept_Button.Click
        Try
            ' If saving throws, the message box appears, no DialogResult is set and the dialog
            ' stays open, so the user can retry or cancel.
            _PGAllUserSettings.SaveSettings()

            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' This runs on every close path, Cancel included, so the layout is stored even when the
    ''' settings are discarded.
    ''' </summary>
    Private Sub dlgSettings_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            With clsGlobal.StU
                .Item(clsGlobal.GetStKey(Name, "Location")) = Location
                .Item(clsGlobal.GetStKey(Name, "Size")) = Size
                .Item(clsGlobal.GetStKey(Name, "LabelWidth")) = GalsaRen1.LabelWidth
            End With
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub dlgSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' A fresh object is built on each load, so edits not saved with Accept are dropped.
            _PGAllUserSettings = New clsPGAllUsersSettings(clsGlobal.StA)
            LocalizeMe()
            With clsGlobal.StU
                ' Each stored value is applied only when present, otherwise the designer value
                ' stays; a failed cast jumps to the catch and skips binding the settings object.
                If IsNothing(.Item(clsGlobal.GetStKey(Name, "Location"))) = False Then Location = CType(.Item(clsGlobal.GetStKey(Name, "Location")), System.Drawing.Point)
                If IsNothing(.Item(clsGlobal.GetStKey(Name, "Size"))) = False Then Size = CType(.Item(clsGlobal.GetStKey(Name, "Size")), System.Drawing.Size)
                If IsNothing(.Item(clsGlobal.GetStKey(Name, "LabelWidth"))) = False Then GalsaRen1.LabelWidth = CInt(.Item(clsGlobal.GetStKey(Name, "LabelWidth")))
            End With

            GalsaRen1.SelectedObject = _PGAllUserSettings
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Public wrapper so callers can refresh the texts and images of an open dialog.
    ''' </summary>
    Public Sub LocalizeAll()
        Try
            LocalizeMe()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub LocalizeMe()
        Try
            Icon = clsGlobal.Rm.GetIcon("ToolSettings")
            ' The resource key is the form name plus "_Text", following Name just like the layout
            ' keys.
            Text = clsGlobal.Rm.GetString(Name & "_Text", "Einstellungen")

            Accept_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
End Namespace
