' Translates text with Google Translate by several routes: a JSON endpoint fetched with WebClient,
' an Internet Explorer instance driven over COM, a hosted WinForms WebBrowser control, and a
' translate_t page scrape exposed through Translate and TranslateText. TranslateGoogle chooses
' between the endpoint and the COM browser using the shared _TranslateGoogleApisError flag. Both
' browser routes first fill one shared language-code dictionary from the Translate home page. They
' then map the requested cultures onto its keys before building the translation URL. All state is
' Shared, so one browser instance, one dictionary and one flag serve every caller, and the browser
' routes block the calling thread with sleeps while they poll page readiness.
Imports System
Imports System.Threading
Imports System.Runtime.InteropServices
Imports SHDocVw
Imports System.Text

Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Collections.Generic
Imports System.Web
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Mime

Namespace ZentaRa.Google
  Public NotInheritable Class Translator

    ''' <summary>
    ''' Starts as True, and the inner catch of TranslateGoogle is the only place that assigns it.
    ''' While it is True, TranslateGoogle skips the JSON endpoint and uses the COM browser.
    ''' </summary>
    Private Shared _TranslateGoogleApisError As Boolean = True
    ''' <summary>
    ''' Declared WithEvents so that IE_OnQuit can clear this reference when the browser closes.
    ''' TranslateGoogleIE and TranslateGoogleIELanguageDictionary then create a fresh instance on
    ''' their next call.
    ''' </summary>
    Private Shared WithEvents _IE As InternetExplorer = Nothing
    ''' <summary>
    ''' Shared by both dictionary loaders. Whichever runs first fills it, and the other then returns
    ''' at once because it is no longer Nothing.
    ''' </summary>
    Private Shared _IeLanguageDictionary As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Keeps only the part before the first dash when a dash is present. For example, "en-US"
    ''' becomes "en", and "fr" is returned unchanged.
    ''' </summary>
    Private Shared Function CultureNormalize(sCulture As String) As String
      Dim S() As String = sCulture.Split("-")
      If S.Length > 1 Then sCulture = S(0)
      Return sCulture
    End Function


    Public Shared Function TranslateGoogleWebBrowser(ByRef ie As WebBrowser, text As String, fromCulture As String, toCulture As String) As String
      Try
        Dim url As String

        TranslateGoogleIELanguageDictionaryWebBrowser(ie)

        Dim translate As String = String.Empty
        fromCulture = TranslateGoogleIECulture(fromCulture)
        toCulture = TranslateGoogleIECulture(toCulture)
        ' The delay between readiness polls comes from clsGlobal.StA for the key
        ' TranslatorIeSleepTimeout. Any result of zero or less falls back to 100 ms.
        Dim sleepTimeout As Integer = clsGlobal.StA("TranslatorIeSleepTimeout", 0)
        If sleepTimeout <= 0 Then
          sleepTimeout = 100
        End If

        url = String.Format("https://translate.google.com/?sl={0}&tl={1}&text={2}&op=translate", fromCulture, toCulture, HttpUtility.UrlEncode(text))
        ie.ScriptErrorsSuppressed = True
        ie.Navigate(url, False)
        Thread.Sleep(sleepTimeout)
        ' DoEvents pumps the message loop so the hosted control can make progress on this thread
        ' while it sleeps.
        System.Windows.Forms.Application.DoEvents()

        While ie.IsBusy OrElse ie.ReadyState <> WebBrowserReadyState.Complete
          Thread.Sleep(sleepTimeout)
          System.Windows.Forms.Application.DoEvents()
        End While

        Thread.Sleep(sleepTimeout)

        Dim bFound As Boolean = False
        ' Polls for up to 100 attempts. At the default 100 ms this waits about 10 seconds after
        ' load, and the method returns an empty string if no match appears.
        For i As Integer = 1 To 100
          Dim htmlCollection As HtmlElementCollection

          htmlCollection = ie.Document.GetElementsByTagName("textarea")
          ' The result is taken only once at least two textarea elements exist. It is read from
          ' the one whose lang attribute equals the target code, compared without regard to case.
          If htmlCollection.Count >= 2 Then

            For Each element As HtmlElement In htmlCollection
              Dim sLang As String = element.GetAttribute("lang").ToString.ToLower
              If sLang = toCulture.ToLower Then
                ' Regex.Unescape turns backslash escapes such as \n in the page text into real
                ' characters.
                translate = System.Text.RegularExpressions.Regex.Unescape(element.InnerText)
                bFound = True
                Exit For
              End If
            Next
          End If
          If bFound Then
            Exit For
          End If

          Thread.Sleep(sleepTimeout)
          System.Windows.Forms.Application.DoEvents()
        Next

        Return translate

      Catch ex As Exception
        Throw
      End Try

    End Function


    Private Shared Sub TranslateGoogleIELanguageDictionaryWebBrowser(ByRef ie As WebBrowser)
      Try
        If _IeLanguageDictionary IsNot Nothing Then Return
        ' The dictionary is assigned before the page loads. Any exception is swallowed below, so a
        ' failed or partial load still makes later calls return early without reloading.
        _IeLanguageDictionary = New Dictionary(Of String, String)

        Dim sleepTimeout As Integer = clsGlobal.StA("TranslatorIeSleepTimeout", 0)
        If sleepTimeout <= 0 Then
          sleepTimeout = 100
        End If

        Dim url As String
        url = "https://translate.google.com"


        ie.Navigate(url, False)
        Thread.Sleep(sleepTimeout)
        System.Windows.Forms.Application.DoEvents()

        While ie.IsBusy OrElse ie.ReadyState <> WebBrowserReadyState.Complete
          Thread.Sleep(sleepTimeout)
          System.Windows.Forms.Application.DoEvents()
        End While

        Thread.Sleep(sleepTimeout)

        Dim div_class As String = String.Empty
        Dim div_lang As String = String.Empty
        Dim div_text As String = String.Empty

        For Each div In ie.Document.GetElementsByTagName("div")
          ' Each div carrying data-language-code contributes that code as both key and value.
          ' ContainsKey stops duplicate codes from throwing on Add.
          div_lang = DirectCast(div, HtmlElement).GetAttribute("data-language-code")
          If div_lang.Length > 0 Then
            div_class = div_lang
            div_text = div_lang
            If Not _IeLanguageDictionary.ContainsKey(div_class) Then _IeLanguageDictionary.Add(div_class, div_text)
          End If
        Next

        Return

      Catch ex As Exception
      End Try
    End Sub

    Public Shared Function TranslateGoogle(text As String, fromCulture As String, toCulture As String) As String
      Try
        Dim translate As String = String.Empty
        If Not _TranslateGoogleApisError Then
          Try
            fromCulture = CultureNormalize(fromCulture)
            toCulture = CultureNormalize(toCulture)
            ' Any exception from the endpoint or its parsing sets the flag. From then on, this
            ' call and every later call use the browser path.
            translate = TranslateGoogleApis(text, fromCulture, toCulture)
          Catch ex As Exception
            _TranslateGoogleApisError = True
          End Try
        End If

        If _TranslateGoogleApisError Then
          ' The browser path needs the dictionary loaded before the cultures are mapped, because
          ' TranslateGoogleIECulture returns its input unchanged while the dictionary is Nothing.
          TranslateGoogleIELanguageDictionary()
          fromCulture = TranslateGoogleIECulture(fromCulture)
          toCulture = TranslateGoogleIECulture(toCulture)

          translate = TranslateGoogleIE(text, fromCulture, toCulture)
        End If

        Return translate
      Catch ex As Exception
        Throw
      End Try
    End Function


    Private Shared Sub TranslateGoogleIELanguageDictionary()
      Try
        If _IeLanguageDictionary IsNot Nothing Then Return
        _IeLanguageDictionary = New Dictionary(Of String, String)

        Dim sleepTimeout As Integer = clsGlobal.StA("TranslatorIeSleepTimeout", 0)
        If sleepTimeout <= 0 Then
          sleepTimeout = 100
        End If

        Dim url As String
        url = "https://translate.google.com"

        Dim o As Object
        If _IE Is Nothing Then
          ' The instance is created late-bound through COM and made visible and silent. It is kept
          ' in the shared field and reused across calls.
          _IE = CreateObject("InternetExplorer.Application", "")
          _IE.Visible = True
          _IE.Silent = True
          Thread.Sleep(sleepTimeout)
        End If

        o = Nothing

        CType(_IE, IWebBrowser2).Navigate(url, o, o, o, o)
        ' The first loop waits until the browser is not busy and reports READYSTATE_COMPLETE. The
        ' second loop waits until the DOM document exists and its readyState is "complete".
        While Not (Not _IE.Busy And _IE.ReadyState = tagREADYSTATE.READYSTATE_COMPLETE)
          Thread.Sleep(sleepTimeout)
        End While
        While _IE.Document Is Nothing OrElse _IE.Document.readyState <> "complete"
          Thread.Sleep(sleepTimeout)
        End While

        Thread.Sleep(sleepTimeout)

        Dim div_class As String = String.Empty
        Dim div_lang As String = String.Empty
        Dim div_text As String = String.Empty

        ' Scans the language list sections. It takes the code as the text after the first dash in
        ' the wrapper class name, and the display name from the inner language-name div. The name
        ' is left empty if no such div exists.
        For Each div In _IE.Document.getElementsByTagName("div")
          If div.className = "language_list_section" Then

            For Each div2 In div.getElementsByTagName("div")
              If div2.className.IndexOf("language_list_item_wrapper language_list_item_wrapper-") > -1 Then

                ' Split with a limit of 2 keeps any later dashes in the code. For example, a
                ' suffix "zh-CN" stays "zh-CN".
                div_lang = div2.className.Split(New [Char]() {"-"c}, 2)(1).ToString().Trim()

                div_text = String.Empty
                For Each div4 In div2.getElementsByTagName("div")
                  If div4.className = "language_list_item language_list_item_language_name" Then
                    div_text = div4.innerText.ToString().Trim()
                    Exit For
                  End If
                Next

                If Not _IeLanguageDictionary.ContainsKey(div_lang) Then
                  _IeLanguageDictionary.Add(div_lang, div_text)
                End If

              End If
            Next
          End If
        Next

        Return

      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Tries three lookups in order: the exact culture, its part before the dash, and then the
    ''' first key that starts with that part. For example, "zh-TW" with only "zh-CN" present yields
    ''' "zh-CN". If none of these match, the input is returned unchanged.
    ''' </summary>
    Private Shared Function TranslateGoogleIECulture(sCulture As String) As String

      If _IeLanguageDictionary Is Nothing Then Return sCulture

      If _IeLanguageDictionary.ContainsKey(sCulture) Then Return sCulture

      Dim oCulture As Object = CultureNormalize(sCulture)
      If _IeLanguageDictionary.ContainsKey(oCulture) Then Return oCulture

      For Each kvp As KeyValuePair(Of String, String) In _IeLanguageDictionary
        If kvp.Key.StartsWith(oCulture) Then
          sCulture = kvp.Key
          Exit For
        End If
      Next

      Return sCulture

    End Function

    Private Shared Function TranslateGoogleIE(text As String, fromCulture As String, toCulture As String) As String
      Try

        Dim sleepTimeout As Integer = clsGlobal.StA("TranslatorIeSleepTimeout", 0)
        If sleepTimeout <= 0 Then
          sleepTimeout = 100
        End If

        Dim url As String
        url = String.Format("https://translate.google.com/#view=home&op=translate&sl={0}&tl={1}&text={2}", fromCulture, toCulture, HttpUtility.UrlEncode(text))

        Dim o As Object
        If _IE Is Nothing Then
          _IE = CreateObject("InternetExplorer.Application", "")
          _IE.Visible = True
          _IE.Silent = True
          Thread.Sleep(sleepTimeout)
        End If

        o = Nothing

        CType(_IE, IWebBrowser2).Navigate(url, o, o, o, o)

        While Not (Not _IE.Busy And _IE.ReadyState = tagREADYSTATE.READYSTATE_COMPLETE)
          Thread.Sleep(sleepTimeout)
        End While
        While _IE.Document Is Nothing OrElse _IE.Document.readyState <> "complete"
          Thread.Sleep(sleepTimeout)
        End While

        Thread.Sleep(sleepTimeout)

        Dim translate As String = String.Empty
        Dim textAreas As String = "TEXTAREA"
        ' The DOM members below are resolved late-bound at run time because the items are typed as
        ' Object.
        Dim classNameResult As Object = "tlid-translation translation"

        Dim sb As New StringBuilder()

        For Each item As Object In _IE.Document.getElementsByTagName(textAreas)
          If item.className = classNameResult Then
            For Each subitem As Object In item.getElementsByTagName(textAreas)
              ' Inner textareas are joined one per line, and otherwise the element's own text is
              ' used. AppendLine leaves a trailing newline in the result, and the result stays
              ' empty if no textarea has this class name.
              sb.AppendLine(subitem.innerText)
            Next
            If sb.Length = 0 Then sb.AppendLine(item.innerText)
            translate = System.Text.RegularExpressions.Regex.Unescape(sb.ToString())
            Exit For
          End If
        Next

        Return translate

      Catch ex As Exception
        Throw
      End Try
    End Function

    ''' <summary>
    ''' Raised by the COM browser when it closes, whether by IE_Quit or by the user. Clearing the
    ''' field makes the next translation create a new instance.
    ''' </summary>
    Private Shared Sub IE_OnQuit() Handles _IE.OnQuit
      Try
        If _IE IsNot Nothing Then
          _IE = Nothing
        End If
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Only requests the close. The field is cleared afterwards by IE_OnQuit when the OnQuit event
    ''' arrives.
    ''' </summary>
    Public Shared Sub IE_Quit()
      Try
        If _IE IsNot Nothing Then
          _IE.Quit()
        End If
      Catch ex As Exception
      End Try
    End Sub

    Private Shared Function TranslateGoogleApis(text As String, fromCulture As String, toCulture As String) As String
      Try
        Dim url As String
        url = String.Format("https://translate.googleapis.com/translate_a/single?client=gtx&sl={0}&tl={1}&dt=t&q={2}", fromCulture, toCulture, HttpUtility.UrlEncode(text))
        Dim translate As String = String.Empty
        Dim myWebRequest As WebClient
        Dim html As String
        myWebRequest = New WebClient()
        Dim headers As WebHeaderCollection = myWebRequest.Headers
        ' Adds a user-agent header and a UTF-8 accept-charset header. Setting Encoding to UTF8
        ' makes DownloadString decode the body as UTF-8.
        headers.Add(HttpRequestHeader.UserAgent, "Mozilla/5.0")
        headers.Add(HttpRequestHeader.AcceptCharset, "UTF-8")
        myWebRequest.Encoding = Encoding.UTF8
        html = myWebRequest.DownloadString(url)
        translate = GetStrFromtTranslate(html)
        Return translate

      Catch ex As Exception
        Throw
      End Try
    End Function


    ''' <summary>
    ''' Extracts the translation by string slicing rather than JSON parsing. For a reply such as
    ''' [[["Hola","Hello",null,null,1]],null,"en"], the text from offset 4 up to the last "]," is
    ''' split on ,[" into segments. Each segment is cut at its last ", and the first quoted item of
    ''' each is kept, giving Hola. Multiple segments are joined with spaces.
    ''' </summary>
    Private Shared Function GetStrFromtTranslate(strVal As String)
      Dim sb As New StringBuilder()
      ' If "]," is absent, i is -1 and Substring throws. That exception reaches TranslateGoogle,
      ' which then sets the error flag.
      Dim i As Integer = strVal.LastIndexOf("],")
      Dim strPart As String = strVal.Substring(4, i - 4)
      Dim splitPart As String() = strPart.Split(New String() {",["""}, StringSplitOptions.None)

      For Each s As String In splitPart
        i = s.LastIndexOf(""",")
        Dim ss As String() = s.Substring(0, i).Split(New String() {"""," & ChrW(34)}, StringSplitOptions.None)
        If sb.Length > 0 Then sb.Append(" ")
        sb.Append(ss(0))
      Next

      Return System.Text.RegularExpressions.Regex.Unescape(sb.ToString())

    End Function

    Private Shared Function CharMatch(match As Match) As String
      ' Parses capture group 1 as hexadecimal and returns that code point. For example, "41" gives
      ' 65, which is "A".
      Return [Char].ConvertFromUtf32(Int32.Parse(match.Groups(1).Value, NumberStyles.HexNumber))
    End Function

    Private Shared Function StrRemoveDoubleQuote(strVal As String)
      strVal = strVal.Substring(1, strVal.Length - 2)

      strVal = strVal.Replace("\u0026", "&")
      strVal = strVal.Replace("\u003e", ">")
      strVal = strVal.Replace("\u003c", "<")
      strVal = strVal.Replace("\""", ChrW(39))
      Return strVal
    End Function

    Public Shared Function Translate(text As String, fromLanguage As String, toLanguage As String) As String
      Dim strResult As String = String.Empty
      Try
        ' Builds the langpair value in the from|to form, for example "en|fr".
        Dim languagePair As String = String.Format("{0}|{1}", fromLanguage, toLanguage)
        strResult = TranslateText(text, languagePair)

        Trace.WriteLine(String.Format("Given Text is {0} and Target Language is {1}. Result - {2}.", text, toLanguage, strResult))

        strResult = HttpUtility.HtmlDecode(strResult)
      Catch e As Exception
        Dim msg As String = "Exception while translating, please check the connectivity." + e.Message
        Trace.WriteLine(msg)
        ' Every failure is rethrown as a WebException whose message ends with the original
        ' exception's message.
        Throw New WebException(msg)
      End Try
      Return strResult
    End Function

    Public Shared Function TranslateText(input As String, languagePair As String) As String
      Dim url As String = String.Format("http://www.google.com/translate_t?hl=en&ie=UTF8&text={0}&langpair={1}", HttpUtility.UrlEncode(input), languagePair)

      Dim client As New WebClient()
      client.Encoding = Encoding.UTF8
      Dim result As String = DownloadStringUsingResponseEncoding(client, url)

      ' Keeps the text between the tag that opens with <span title=" and its closing </span>. The
      ' first cut skips the marker, the second skips past the end of that opening tag, and the
      ' third stops at </span>.
      result = result.Substring(result.IndexOf("<span title=""") + "<span title=""".Length)
      result = result.Substring(result.IndexOf(">") + 1)
      result = result.Substring(0, result.IndexOf("</span>"))
      Return result.Trim()
    End Function


    Private Shared Function DownloadStringUsingResponseEncoding(client As WebClient, address As String) As String
      If client Is Nothing Then Throw New ArgumentNullException("client")

      ' DownloadData has to run first because it fills client.ResponseHeaders.
      ' GetResponseContentType throws InvalidOperationException when no headers exist.
      Return DownloadStringUsingResponseEncoding(client, client.DownloadData(address))
    End Function

    Private Shared Function DownloadStringUsingResponseEncoding(client As WebClient, data As Byte()) As String
      ' Detect the content type and the server-specified encoding.
      Dim responseContentType As Object = GetResponseContentType(client)
      ' Uses the charset from the Content-Type header when one is present, and otherwise
      ' client.Encoding. For example, "text/html; charset=ISO-8859-1" decodes the bytes as
      ' Latin-1.
      Dim responseEncoding As Object = If((responseContentType IsNot Nothing AndAlso Not String.IsNullOrEmpty(responseContentType.CharSet)), Encoding.GetEncoding(responseContentType.CharSet), client.Encoding)

      ' Decode the data using the detected/specified encoding.
      Return responseEncoding.GetString(data)
    End Function

    Private Shared Function GetResponseContentType(client As WebClient) As ContentType
      If client Is Nothing Then Throw New ArgumentNullException("client")

      Dim headers As Object = client.ResponseHeaders
      If headers Is Nothing Then Throw New InvalidOperationException("Response headers not available.")

      Dim headerValue As Object = headers("Content-Type")
      ' Returns Nothing when the response has no Content-Type. The caller then falls back to the
      ' client's encoding.
      If String.IsNullOrEmpty(headerValue) Then Return Nothing

      Return New ContentType(headerValue)
    End Function
  End Class
End Namespace
