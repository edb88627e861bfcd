Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'測試用：以同一個工作階段（Cookie）開啟網頁並送出表單
Public Class WebSession

    ''' <summary>
    ''' The base URL comes from SITE_URL when it is set, otherwise a local address is used. The
    ''' trailing slash lets pages be given as relative paths.
    ''' </summary>
    Public Shared ReadOnly strSiteUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080") & "/"
    ''' <summary>
    ''' Each instance has its own cookies, and so its own server session. A new WebSession starts a
    ''' clean session.
    ''' </summary>
    Private objCookies As New CookieContainer
    ''' <summary>
    ''' strUrl and strHtml hold the last page. Post sends to strUrl and reads hidden fields from
    ''' strHtml, so GetPage must come first.
    ''' </summary>
    Public strUrl As String
    Public strHtml As String

    Public Function GetPage(ByVal parPath As String) As String
        strUrl = strSiteUrl & parPath
        Return Send(Nothing)
    End Function

    '以目前頁面的隱藏欄位加上 parFields（名稱、值…）回傳
    Public Function Post(ByVal ParamArray parFields() As String) As String
        Dim strBody As New StringBuilder
        ' The pattern expects hidden inputs with attributes in type, name, id, value order. Values
        ' are HTML-decoded and then URL-escaped.
        For Each objMatch As Match In Regex.Matches(strHtml, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]+"" value=""([^""]*)""")
            ' A hidden field that the caller also supplies, such as __EVENTTARGET, is skipped so
            ' that only the caller's value is sent.
            If Array.IndexOf(parFields, objMatch.Groups(1).Value) >= 0 Then Continue For
            strBody.Append(objMatch.Groups(1).Value & "=" & Uri.EscapeDataString(WebUtility.HtmlDecode(objMatch.Groups(2).Value)) & "&")
        Next
        ' Fields are read as name/value pairs: an odd count makes parFields(i + 1) throw. Repeated
        ' names send several values.
        For i As Integer = 0 To parFields.Length - 1 Step 2
            strBody.Append(Uri.EscapeDataString(parFields(i)) & "=" & Uri.EscapeDataString(parFields(i + 1)) & "&")
        Next
        Return Send(strBody.ToString())
    End Function

    Private Function Send(ByVal parBody As String) As String
        Dim objReq As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        ' Setting Proxy to Nothing keeps the system proxy out of requests to the test site.
        objReq.Proxy = Nothing
        objReq.CookieContainer = objCookies
        ' A body means a form POST. Nothing means a plain GET.
        If parBody IsNot Nothing Then
            objReq.Method = "POST"
            objReq.ContentType = "application/x-www-form-urlencoded"
            Dim bytBody() As Byte = Encoding.UTF8.GetBytes(parBody)
            objReq.GetRequestStream().Write(bytBody, 0, bytBody.Length)
        End If
        ' GetResponse throws a WebException on an error status, so the test fails there instead of
        ' parsing an error page.
        Using objResp As WebResponse = objReq.GetResponse(), sr As New StreamReader(objResp.GetResponseStream(), Encoding.UTF8)
            strHtml = sr.ReadToEnd()
        End Using
        Return strHtml
    End Function

    '頁面中 __doPostBack 連結（文字為 parText）的目標
    Public Function LinkTarget(ByVal parText As String) As String
        ' The link text must match exactly. An empty string is returned when no link matches.
        Return Regex.Match(strHtml, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & Regex.Escape(parText) & "<").Groups(1).Value
    End Function

    '清單（select）的各選項值
    Public Function OptionValues(ByVal parName As String) As String()
        ' The lazy match stops at the first </select> after the named list. A missing list gives
        ' an empty array, and the blank option counts as "".
        Dim strSelect As String = Regex.Match(strHtml, "<select [^>]*name=""" & Regex.Escape(parName) & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(strSelect, "value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

End Class
