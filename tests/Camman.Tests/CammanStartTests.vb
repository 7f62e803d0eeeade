Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' CAMMAN as its application framework starts it: the main window ends its licence check in demo
''' mode, and the menu's ToolfrmDataPrt opens the part window on the standard database. Camman.exe
''' is loaded from the app folder (a compile-time reference would put its Camman.clsGlobal in front
''' of the plug-ins' clsGlobal in this Camman.Tests namespace).
''' </summary>
Public Class CammanStartTests

    ''' <summary>Lets the message loop run until cond holds or the time is up.</summary>
    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    <Fact>
    Public Sub StartEndsInDemoModeAndToolfrmDataPrtOpensPartWindowOnStandardDb()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        ' What My.MyApplication.OnCreateMainForm does before the main form is shown.
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Assert.False(CBool(asm.GetType("Camman.clsGlobal").GetField("LicenseCam").GetValue(Nothing)))
            Assert.Contains("DEMO", frm.Text)

            Dim toolClick As MethodInfo = frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            toolClick.Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolfrmDataPrt"), Nothing)})
            Dim child As Form = Nothing
            Assert.True(PumpUntil(Function()
                                      child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                      Return child IsNot Nothing AndAlso child.Visible
                                  End Function, 60000))
            Assert.Contains(EvteVik.EvteVik.DbStd(), CStr(CObj(child).dbDc.CnnStr))
            frm.Close()
        End Using
    End Sub
End Class
