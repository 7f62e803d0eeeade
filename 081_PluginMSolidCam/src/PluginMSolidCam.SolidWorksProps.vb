Option Explicit On

Imports System.Data.SqlTypes
Imports System.IO
Imports MelneNor
Imports System.Net.Mail


Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Imports PluginMIface
Imports PluginMIface.clsHelper.SpecialParameters

Partial Public Class PluginMSolidCam
    ' ------------------------------------------------------------
#Region "Declarations"
    ' ------------------------------------------------------------

#End Region

    ' ------------------------------------------------------------
#Region "DM API"
    ' ------------------------------------------------------------

    Private Shared Function swDmGetDocType(ByVal fnp As String) As swDmEnumDocType

        Dim path As String
        Dim ext As String

        swDmGetDocType = swDmEnumDocType.swDmDocumentUnknown
        path = fnp
        ' Get family of the document
        ext = System.IO.Path.GetExtension(path).ToLower
        ' The extension is lowercased, so matching ignores case; unlike SwDmSetProps, template
        ' extensions return swDmDocumentUnknown here.
        If ext = ".sldasm" Then
            swDmGetDocType = swDmEnumDocType.swDmDocumentAssembly
        ElseIf ext = ".slddrw" Then
            swDmGetDocType = swDmEnumDocType.swDmDocumentDrawing
        ElseIf ext = ".sldprt" Then
            swDmGetDocType = swDmEnumDocType.swDmDocumentPart
        Else
            swDmGetDocType = swDmEnumDocType.swDmDocumentUnknown
            Exit Function
        End If

    End Function

    Private Shared Sub SwDmSetProps(ByVal swDmDocFullName As String)
        '--------------------------------------------------------------------------------
        ' set SolidWorks documents custom properties 
        '--------------------------------------------------------------------------------

        Dim fnp As String
        Dim fnx As String
        Dim swConfigName As String
        Dim swOptions As Integer
        Dim swDmErrors As Integer
        Dim swApp As Object
        Dim swDoc As Object


        fnp = swDmDocFullName
        fnx = Path.GetExtension(swDmDocFullName)
        swApp = _swApp

        ' prevent regenerate this model during its document activation
        ' (Default settings in Tools - Options - System Options - External References)
        swDoc = swApp.GetFirstDocument
        ' A document already open in the session is saved and closed here, and Exit Sub keeps it
        ' from being opened a second time below.
        Do Until (swDoc Is Nothing)
            ' Paths are compared case-insensitively, as Windows file names are.
            If StrComp(fnp, CStr(swDoc.GetPathName), CompareMethod.Text) = 0 Then
                swConfigName = CStr(swDoc.GetTitle)
                ' The window title serves as the activation name for ActivateDoc2.
                swApp.ActivateDoc2(swConfigName, False, swOptions)
                SwSetProps(swDoc)
                swDoc.Save()
                ' CloseDoc takes the full path, not the title used for activation.
                swApp.CloseDoc(fnp)
                Exit Sub
            End If
            swDoc = swDoc.GetNext
        Loop


        ' Templates are handled like their document types; any other extension leaves the document
        ' untouched.
        If StrComp(fnx, ".sldprt", CompareMethod.Text) = 0 _
                Or StrComp(fnx, ".prtdot", CompareMethod.Text) = 0 Then
            '-----------------------------------
            swDoc = swApp.OpenDoc6(fnp _
                                   , CInt(swDocumentTypes_e.swDocPART) _
                                   , 0 _
                                   , "", swDmErrors, swOptions)

            ' set props for PART and all its configurations
            If swDoc IsNot Nothing Then
                SwSetProps(swDoc)
                swDoc.Save()
                swApp.CloseDoc(fnp)
            End If

        ElseIf StrComp(fnx, ".sldasm", CompareMethod.Text) = 0 _
       Or StrComp(fnx, ".asmdot", CompareMethod.Text) = 0 Then
            '-----------------------------------
            swDoc = swApp.OpenDoc6(fnp _
                                   , CInt(swDocumentTypes_e.swDocASSEMBLY) _
                                   , 0 _
                                   , "", swDmErrors, swOptions)

            ' set props for ASSEMBLY and all its configurations
            If swDoc IsNot Nothing Then
                SwSetProps(swDoc)
                swDoc.Save()
                swApp.CloseDoc(fnp)
            End If

        ElseIf StrComp(fnx, ".slddrw", CompareMethod.Text) = 0 _
              Or StrComp(fnx, ".drwdot", CompareMethod.Text) = 0 Then
            '-----------------------------------
            swDoc = swApp.OpenDoc6(fnp _
                                   , CInt(swDocumentTypes_e.swDocDRAWING) _
                                   , 0 _
                                   , "", swDmErrors, swOptions)

            ' set props for DRAWING and all its configurations
            If swDoc IsNot Nothing Then
                SwSetProps(swDoc)
                swDoc.Save()
                swApp.CloseDoc(fnp)
            End If

        End If


    End Sub

    Private Shared Sub SwDmSetProps2(ByVal swDmDocFullName As String)
        '--------------------------------------------------------------------------------
        ' set SolidWorks documents custom properties
        ' without opening or closing of the document
        '--------------------------------------------------------------------------------

        Dim fnp As String
        Dim fnx As String
        Dim swConfigName As String
        Dim swOptions As Integer
        Dim swApp As Object
        Dim swDoc As Object


        fnp = swDmDocFullName
        fnx = Path.GetExtension(swDmDocFullName)
        swApp = _swApp

        ' prevent regenerate this model during its document activation
        ' (Default settings in Tools - Options - System Options - External References)
        swDoc = swApp.GetFirstDocument
        ' Only documents already open in the session are updated; nothing happens if the path is
        ' not found, and the document stays open.
        Do Until (swDoc Is Nothing)
            If StrComp(fnp, CStr(swDoc.GetPathName), CompareMethod.Text) = 0 Then
                swConfigName = CStr(swDoc.GetTitle)
                swApp.ActivateDoc2(swConfigName, False, swOptions)
                SwSetProps(swDoc)
                swDoc.Save()
                Exit Do
            End If
            swDoc = swDoc.GetNext
        Loop

    End Sub


    Private Shared Sub SwDocShow()
        '--------------------------------------------------------------------------------
        ' shows current document after opening by DM API
        ' relevant for PDM SW workgroup but not PDM SW professionals
        '--------------------------------------------------------------------------------

        Dim swDoc As Object
        Dim swView As Object

        ' Any error is ignored so that restoring the window never interrupts the caller.
        Try

            swDoc = _swApp.ActiveDoc
            ' With no active document or view there is nothing to restore.
            If swDoc Is Nothing Then Exit Sub

            swView = swDoc.ActiveView
            If swView Is Nothing Then Exit Sub

            ' if external reference window has been closed then open it again
            If swView.FrameState = 2 Then
                swView.FrameLeft = 0
                swView.FrameTop = 0
                swView = swDoc.ActiveView
                swView.FrameState = CInt(swWindowState_e.swWindowRestored)
            End If

        Catch ex As Exception

        End Try


    End Sub

#End Region

    ' ------------------------------------------------------------
#Region "working directory to keyword"
    ' ------------------------------------------------------------

    Private Shared Sub SwWorkingDirectorySet()
        '--------------------------------------------------------------------------------
        ' set SW session working directory to keyword
        '--------------------------------------------------------------------------------

        Try
            ' Comparing lowercased paths avoids resetting a directory that differs only in case; a
            ' Nothing _fileDirectory throws and is shown as a message.
            If CStr(_swApp.GetCurrentWorkingDirectory).ToLower <> _fileDirectory.ToLower Then
                _swApp.SetCurrentWorkingDirectory(_fileDirectory)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

    ' ------------------------------------------------------------
#Region "SolidWorks session"
    ' ------------------------------------------------------------

    Private Shared Function GetSdApp() As Boolean
        Dim swAppType As Type

        Dim prc As Process
        Dim stw As Stopwatch
        Dim tos As Long

        Try
            ' get application type by ProgID please note 
            ' class type (CLSID) of the process may differ if several distributions were ever installed
            swAppType = Type.GetTypeFromProgID(_ProgId)
            ' get active application instance 
            ' by its ProgID registered in Windows registry
            _sdApp = Runtime.InteropServices.Marshal.GetActiveObject(_ProgId)
            ' Set the "Visible" property to true
            _sdApp.Visible = True
            Return True
        Catch
            ' Reached when no registered instance is running or setting Visible failed; a new
            ' session is then started from _programPath.
            Try
                ' Where the configured program is not there, the application registered for the
                ' ProgID is created.
                If Not IO.File.Exists(_programPath) Then
                    _sdApp = CreateObject(_ProgId)
                    _sdApp.Visible = True
                    Return True
                End If
                stw = New Stopwatch
                tos = _timeoutMs

                'if GetActiveObject method was failed to get a session
                'then let's start new session on our own
                'wait until new application is ready to accept a new command
                stw.Start()
                prc = Process.Start(New ProcessStartInfo(_programPath) With {.WorkingDirectory = _workingDirectory})
                ' Each wait is limited to 500 ms, so the timeout branch below is checked while the
                ' started process is not idle yet.
                Do Until prc.WaitForInputIdle(500)
                    If stw.ElapsedMilliseconds >= tos Then
                        MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_Timeout", "Timeout by start process : '{0}'!", {_programPath}),
                                      MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                        prc.Dispose()
                        Return False
                    Else
                        Threading.Thread.Sleep(500)
                    End If
                Loop

                stw.Stop()

                prc.Dispose()
                prc = Nothing

                ' give the application a pause for loading data into UI
                Threading.Thread.Sleep(_startupDelay)

                'get active application instance 
                'by its ProgID registered in Windows registry
                stw.Start()
                Do While IsNothing(_sdApp)
                    Try
                        _sdApp = Runtime.InteropServices.Marshal.GetActiveObject(_ProgId)
                        ' Set the "Visible" property to true
                        _sdApp.Visible = True
                        Exit Do
                    Catch ex As Exception
                        ' Resetting to Nothing makes a failed Visible assignment retry instead of
                        ' ending the loop with a half-initialized reference.
                        _sdApp = Nothing
                    End Try

                    If stw.ElapsedMilliseconds >= tos Then
                        MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_TimeoutGetActiveObject", "Timeout by GetActiveObject : '{0}'!", {_ProgId}),
                                      MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                        Return False
                    Else
                        Threading.Thread.Sleep(500)
                    End If
                Loop
                stw.Stop()


                Return True
            Catch ex As Exception
                ' Errors from starting the process propagate to the caller; timeouts instead
                ' report False after a message.
                Throw
            End Try
        End Try

    End Function

    Private Shared Sub ReleaseSdAppCOMReference()

        'clean up COM refs
        If Not _sdApp Is Nothing Then
            ' Releases every runtime-callable-wrapper reference at once; the double collect around
            ' WaitForPendingFinalizers also frees COM objects released by finalizers.
            If Runtime.InteropServices.Marshal.IsComObject(_sdApp) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(_sdApp)
            ' Clearing the field lets GetSdApp attach afresh on its next call.
            _sdApp = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End If

    End Sub

#End Region

End Class
