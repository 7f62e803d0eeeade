' Builds a unique ID by sending six query parameters to a REST endpoint and joining the two parts
' of its JSON reply. On Shown, QueryCamFill seeds the Query dictionary from the optional DataRow
' Dr, and those values are copied into the editable text boxes. On either button click, QueryFill
' reads the boxes back into Query and validates them. The URL is then built from BaseUri plus the
' six parameters, fetched, and deserialized into Info. Uid ends up as "Block1_Block2", and OK is
' enabled only while Uid is non-empty, so callers should read Uid after DialogResult.OK.
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Web
Public Class dlgUid
  ''' <summary>
  ''' Empty until a lookup succeeds; OK_ButtonEnabled decides whether OK is enabled from its length
  ''' alone.
  ''' </summary>
  Public Uid As String = String.Empty
  Public BaseUri As String = "https://integration.example/CAMMANIntegration_API/rest/Camman2Outsystems/GetCode"
  ''' <summary>
  ''' Keys are case-insensitive, so "bomnumber" and "BomNumber" reach the same entry; these defaults
  ''' remain when Dr is Nothing.
  ''' </summary>
  Public Query As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase) From {{"BomNumber", ""}, {"AA", ""}, {"SupplierPlantNumber", "213M"}, {"Customer", "INT"}, {"Product", ""}, {"OrderNumber", ""}}
  ''' <summary>
  ''' Assign before showing the dialog to get prefilled values; the row must have Text06, Name and
  ''' ProjectName columns, or QueryCamFill reports the exception.
  ''' </summary>
  Public Dr As DataRow = Nothing
  Private Sub dlgUid_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Me.Font = New Font("Consolas", Me.Font.Size)
    Me.Text = "UniqueID"
    Me.Icon = RmI.GetIcon("dlgUid")
    Call MelneNor.MyForm.LayoutLoad(Me, StU)
    ' Replaces the field's initial value with the stored setting before Shown copies BaseUri into
    ' TextBox1.
    BaseUri = CStr(StA("UidBaseUri", Nothing))
    Me.Label1.Text = "BaseUri"
    Me.Label2.Text = "BomNumber".PadRight(20, " "c) & " = SAP Nr. (ersten 10 Stellen)"
    Me.Label3.Text = "AA".PadRight(20, " "c) & " = SAP Nr. (letzen 2 Stellen)"
    Me.Label4.Text = "SupplierPlantNumber".PadRight(20, " "c) & " = 213M"
    Me.Label5.Text = "Customer".PadRight(20, " "c) & " = INT oder OEM"
    Me.Label6.Text = "Product".PadRight(20, " "c) & " = Benennung (ersten 2 Stellen)"
    Me.Label7.Text = "OrderNumber".PadRight(20, " "c) & " = Fremd Auftr. Nr."
    Me.Label8.Text = "UrlPath"
    Me.Label9.Text = "ResponseString"
    Me.Label10.Text = "Block1"
    Me.Label11.Text = "Block2"
    ' Base URI and result boxes are display-only; only TextBox2 to TextBox7 feed the query.
    Me.TextBox1.ReadOnly = True
    Me.TextBox8.ReadOnly = True
    Me.TextBox9.ReadOnly = True
    Me.TextBox10.ReadOnly = True
    Me.TextBox11.ReadOnly = True
    ' Uid is still empty here, so OK starts disabled.
    Call OK_ButtonEnabled()
  End Sub

  Private Sub dlgUid_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    Try
      ' Must run before the boxes are filled, since they are copied from Query.
      Call QueryCamFill()
      Me.TextBox1.Text = BaseUri
      Me.TextBox2.Text = Query("BomNumber")
      Me.TextBox3.Text = Query("AA")
      Me.TextBox4.Text = Query("SupplierPlantNumber")
      Me.TextBox5.Text = Query("Customer")
      Me.TextBox6.Text = Query("Product")
      Me.TextBox7.Text = Query("OrderNumber")
      Call OK_ButtonEnabled()
      Me.TextBox7.Focus()
      Me.TextBox7.SelectAll()
    Catch ex As Exception

    End Try
  End Sub

  Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
    Try
      ' QueryFill clears the previous Uid and results first, so a failed validation leaves OK
      ' disabled.
      If Me.QueryFill = False Then
        Exit Sub
      End If
      Dim builder As UriBuilder
      builder = New UriBuilder(BaseUri)
      ' Parsing the existing query keeps any parameters already in BaseUri; ToString URL-encodes
      ' the values, e.g. "...GetCode?BomNumber=1234567890&AA=00&SupplierPlantNumber=213M&...".
      Dim q = HttpUtility.ParseQueryString(builder.Query)
      q.Add("BomNumber", Query("BomNumber"))
      q.Add("AA", Query("AA"))
      q.Add("SupplierPlantNumber", Query("SupplierPlantNumber"))
      q.Add("Customer", Query("Customer"))
      q.Add("Product", Query("Product"))
      q.Add("OrderNumber", Query("OrderNumber"))
      builder.Query = q.ToString
      Dim UrlPath = builder.Uri.ToString
      Me.TextBox8.Text = UrlPath
      Dim ResponseString As String = ""
      ' Synchronous download, so the form does not respond until the request returns.
      Using wc As New WebClient
        ResponseString = wc.DownloadString(UrlPath)

      End Using
      Me.TextBox9.Text = ResponseString
      ' JSON property names match Info, e.g. {"Block1":"A1","Block2":"B2"} gives Uid "A1_B2".
      Dim x = JsonConvert.DeserializeObject(Of Info)(ResponseString)
      Me.TextBox10.Text = x.Block1
      Me.TextBox11.Text = x.Block2
      Me.Uid = String.Format("{0}_{1}", x.Block1, x.Block2)
      Me.Text = "UID: " & Me.Uid
      Call OK_ButtonEnabled()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub OK_ButtonEnabled()
    If Me.Uid.Length = 0 Then
      Me.OK_Button.Enabled = False
    Else
      Me.OK_Button.Enabled = True
    End If
  End Sub

  ''' <summary>
  ''' All six fields are checked without stopping at the first failure, so every empty field's label
  ''' turns Tomato at once. Trimmed values are stored in Query even when the result is False.
  ''' </summary>
  Public Function QueryFill() As Boolean
    Dim Result As Boolean = True
    Me.Uid = String.Empty
    Call OK_ButtonEnabled()
    Me.TextBox8.Text = ""
    Me.TextBox9.Text = ""
    Me.TextBox10.Text = ""
    Me.TextBox11.Text = ""
    Query("BomNumber") = Me.TextBox2.Text.Trim
    If TextBox2.Text.Trim.Length = 0 Then
      Label2.ForeColor = Color.Tomato
      Result = False
    Else
      Label2.ForeColor = Color.Black
    End If
    Query("AA") = Me.TextBox3.Text.Trim
    If TextBox3.Text.Trim.Length = 0 Then
      Label3.ForeColor = Color.Tomato
      Result = False
    Else
      Label3.ForeColor = Color.Black
    End If
    Query("SupplierPlantNumber") = Me.TextBox4.Text.Trim
    If TextBox4.Text.Trim.Length = 0 Then
      Label4.ForeColor = Color.Tomato
      Result = False
    Else
      Label4.ForeColor = Color.Black
    End If
    Query("Customer") = Me.TextBox5.Text.Trim
    If TextBox5.Text.Trim.Length = 0 Then
      Label5.ForeColor = Color.Tomato
      Result = False
    Else
      Label5.ForeColor = Color.Black
    End If
    Query("Product") = Me.TextBox6.Text.Trim
    If TextBox6.Text.Trim.Length = 0 Then
      Label6.ForeColor = Color.Tomato
      Result = False
    Else
      Label6.ForeColor = Color.Black
    End If
    Query("OrderNumber") = Me.TextBox7.Text.Trim
    If TextBox7.Text.Trim.Length = 0 Then
      Label7.ForeColor = Color.Tomato
      Result = False
    Else
      Label7.ForeColor = Color.Black
    End If
    Return Result
  End Function

  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    Me.DialogResult = DialogResult.OK
    Me.Close()
  End Sub

  Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = DialogResult.Cancel
    Me.Close()
  End Sub

  ''' <summary>
  ''' Splits Text06 at its first hyphen and truncates each part. For example, "12345678901-045"
  ''' gives BomNumber "1234567890" and AA "04", while "ABC" gives BomNumber "ABC" and AA "00". Name
  ''' "XYZ" gives Product "XY".
  ''' </summary>
  Private Sub QueryCamFill()
    Try
      If Dr Is Nothing Then
        Exit Sub
      End If

      Dim Text06 As String = Dr("Text06").ToString.Trim
      Dim ProjectNumberId As String = Dr("Name").ToString.Trim
      Dim ProjectNumber As String = Dr("ProjectName").ToString.Trim
      Dim BomNumber As String = ""
      Dim AA As String = ""
      Dim p As Integer = Text06.IndexOf("-")
      If (p = -1) Then
        BomNumber = Text06
        AA = "00"
      Else
        BomNumber = Text06.Substring(0, p)
        AA = Text06.Substring(p + 1)
      End If
      If BomNumber.Length > 10 Then
        BomNumber = BomNumber.Substring(0, 10)
      End If
      If AA.Length > 2 Then
        AA = AA.Substring(0, 2)
      End If

      If ProjectNumberId.Length > 2 Then
        ProjectNumberId = ProjectNumberId.Substring(0, 2)
      End If
      Query("BomNumber") = BomNumber
      Query("AA") = AA
      ' Supplier plant and customer are always reset to fixed values whenever a row is present.
      Query("SupplierPlantNumber") = "213M"
      Query("Customer") = "INT"
      Query("Product") = ProjectNumberId
      Query("OrderNumber") = ProjectNumber

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub dlgUid_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Try
      ' Persists the form layout on every close, whether by OK, Cancel or the window frame.
      Call MelneNor.MyForm.LayoutSave(Me, StU, LayoutSave)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Deserialization target for the endpoint's reply; a missing property stays Nothing, which
  ''' yields an ID like "A1_".
  ''' </summary>
  Friend Class Info
    Public Property Block1 As String
    Public Property Block2 As String
  End Class


  ''' <summary>
  ''' Async counterpart of Button2_Click built on HttpClient. A non-success status throws in
  ''' EnsureSuccessStatusCode and is shown in the catch block. Code after each Await resumes on the
  ''' UI context, so the text boxes can be set directly.
  ''' </summary>
  Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    Try
      If Me.QueryFill = False Then
        Exit Sub
      End If
      Dim builder As UriBuilder
      builder = New UriBuilder(BaseUri)
      Dim q = HttpUtility.ParseQueryString(builder.Query)
      q.Add("BomNumber", Query("BomNumber"))
      q.Add("AA", Query("AA"))
      q.Add("SupplierPlantNumber", Query("SupplierPlantNumber"))
      q.Add("Customer", Query("Customer"))
      q.Add("Product", Query("Product"))
      q.Add("OrderNumber", Query("OrderNumber"))
      builder.Query = q.ToString
      Dim UrlPath = builder.Uri.ToString
      Me.TextBox8.Text = UrlPath
      Dim ResponseString As String = ""
      Using client As HttpClient = New HttpClient(New HttpClientHandler)
        Using response As HttpResponseMessage = Await client.GetAsync(UrlPath)
          response.EnsureSuccessStatusCode()
          ResponseString = Await response.Content.ReadAsStringAsync()
        End Using
      End Using
      Me.TextBox9.Text = ResponseString
      Dim x = JsonConvert.DeserializeObject(Of Info)(ResponseString)
      Me.TextBox10.Text = x.Block1
      Me.TextBox11.Text = x.Block2
      ' Joins both parts with an underscore. This enables OK and shows the ID in the title bar.
      Me.Uid = String.Format("{0}_{1}", x.Block1, x.Block2)
      Me.Text = "UID: " & Me.Uid
      Call OK_ButtonEnabled()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub


End Class
