''' <summary>
''' The checks the view makes on the installed PEPS before it starts the PEPS 3D View.
''' </summary>
Public Class clsPeps

    ''' <summary>
    ''' Registers solidcuta.exe of the last installed PEPS as the viewer's COM server (/regserver):
    ''' never (mrIgnor), when another program is registered (mrUnequal), or every time (mrAlways).
    ''' False with the reason in msg when that fails.
    ''' </summary>
    Public Shared Function SolidcutExeRegister(ByVal mode As clsAllUserSettings.enumModeRegister, ByVal bolIsX64 As Boolean, ByRef msg As String) As Boolean
        If mode = clsAllUserSettings.enumModeRegister.mrIgnor Then Return True
        Try
            Dim dr As DataRow = EvteVik.MelneNorPeps.DtPeps.Rows.Find(EvteVik.MelneNorPeps.GetIdLastInstalledVersion())
            If dr Is Nothing Then Throw New Exception(RmI.GetString("msg_ErrorPeps_01", "PEPS 3D View ist nicht installiert!"))
            Dim exe As String = CStr(dr("Exe"))
            If mode = clsAllUserSettings.enumModeRegister.mrUnequal AndAlso
               String.Equals(EvteVik.MelneNorPeps.GetPepsExeFromRegistry(bolIsX64), exe, StringComparison.OrdinalIgnoreCase) Then Return True
            Using p As Process = Process.Start(exe, "/regserver")
                p.WaitForExit()
            End Using
            Return True
        Catch ex As Exception
            msg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the view supports the PEPS version of the program file (its product version in
    ''' sProductVersion); else the reason in sErrMsg.
    ''' </summary>
    Public Shared Function PepsProductVersionSupported(ByVal sFile As String, ByRef sErrMsg As String, ByRef sProductVersion As String) As Boolean
        Dim bFileIs64 As Boolean = False
        If EvteVik.MelneNorPeps.PepsProductVersionSupported(sFile, bFileIs64, sProductVersion) Then Return True
        sErrMsg = RmI.GetString("Msg_CheckPepsVersion", "Die PEPS Version {0} wird nicht unterstützt!{1}{2}", sProductVersion, vbCrLf, sFile)
        Return False
    End Function

End Class
