' Creates an Outlook mail item, either blank or from an .oft template the user picks, and fills
' placeholders of the form $(Column) in its address, subject and body fields. The values come from
' the first job-data row returned by clsMain.GetDr. Open reads the class name and template folder
' from StA, attaches to a running instance or starts a new one, asks for a template, creates the
' item and then calls PropertiesSet. Option Compare Text makes string comparisons in this file
' case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Data


Public Class clsOutlook

    Private Shared _Classname As String = "Outlook.Application"
    Private Shared _TplDir As String = ""

    Public Shared Sub Open(ByVal file As String)
        Try
            ' The stored settings replace the defaults on each call, and a template folder has its
            ' placeholders resolved before use.
            _Classname = CStr(clsGlobal.StA("OutlookClassname", _Classname))
            _TplDir = CStr(clsGlobal.StA("OutlookTplDir", ""))

            If _TplDir.Length > 0 Then
                _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)
            End If
            Dim app As Object = GetApp()

            AppActivate2(app)

            Dim doc As Object = Nothing
            Dim Template As String = GetTemplate(app)
            If Template.Length = 0 Then
                ' Item type 0 is a mail item. It is shown here already, before PropertiesSet
                ' fills in the job data.
                doc = app.CreateItem(0)
                With doc
                    .ReadReceiptRequested = False
                    .Display()
                End With
            Else
                doc = app.CreateItemFromTemplate(Template)
            End If
            PropertiesSet(doc)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Function GetApp() As Object
        Try
            Dim app As Object = Nothing
            Try
                ' GetObject with no path attaches to a running instance; when none is running it
                ' throws, and CreateObject starts a new one.
                app = GetObject(Nothing, _Classname)
            Catch ex As Exception
                app = CreateObject(_Classname)
            End Try
            Return app
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Sub AppActivate2(ByRef app As Object)
    End Sub

    Private Shared Function GetTemplate(ByRef app As Object) As String
        Try
            Dim strTemplate As String = ""
            Dim strFilter As String = "oft"
            Dim strInitialDirectory As String = _TplDir
            ' When the configured folder is missing, the user's Templates folder is used instead,
            ' with its "Windows\" segment removed.
            If Not Directory.Exists(_TplDir) Then
                strInitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Templates)
                strInitialDirectory = Replace(strInitialDirectory, "Windows\", "")	'Tmp-Verzeichnis Windosws 7
            End If
            ' The dialog is shown only when the folder holds .oft files; otherwise, or on cancel,
            ' the empty result leads Open to a blank mail.
            If Directory.Exists(strInitialDirectory) AndAlso Directory.GetFiles(strInitialDirectory, "*." & strFilter).Length > 0 Then
                Dim dlg As New OpenFileDialog
                dlg.CheckFileExists = True
                dlg.Multiselect = False
                dlg.InitialDirectory = strInitialDirectory
                dlg.Filter = String.Format("{0} files (*.{0})|*.{0}", strFilter)
                If dlg.ShowDialog = DialogResult.OK Then
                    strTemplate = dlg.FileName
                End If
                dlg.Dispose()
                dlg = Nothing
            End If
            Return strTemplate
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Sub PropertiesSet(ByRef doc As Object)
        Try
            Dim dr As DataRow = clsMain.GetDr()
            ' Without job data the item is shown as created, with no placeholders replaced.
            If dr Is Nothing Then
                doc.Display()
                Return
            End If

            With doc
                ' Each field keeps its current text, for example from the template, with only its
                ' placeholders replaced.
                .To = PropertySet(.To, dr)
                .CC = PropertySet(.CC, dr)
                .BCC = PropertySet(.BCC, dr)
                .Subject = PropertySet(.Subject, dr)

                .Body = PropertySet(.Body, dr)

                .ReadReceiptRequested = False
                .Display()
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Shared Function PropertySet(ByVal Text As String, ByRef dr As DataRow) As String
        For Each col As DataColumn In dr.Table.Columns
            ' Example: a column ORDER holding 4711 turns "Job $(ORDER)" or "Job $(order)" into
            ' "Job 4711"; a count of -1 replaces every occurrence, and a DBNull value becomes
            ' empty text.
            If InStr(1, Text, "$(" & col.ColumnName & ")", CompareMethod.Text) > 0 Then
                Text = Replace(Text, "$(" & col.ColumnName & ")", dr(col.ColumnName).ToString, 1, -1, CompareMethod.Text)
            End If
        Next
        Return Text
    End Function

End Class
