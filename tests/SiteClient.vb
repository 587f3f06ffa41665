Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Talks to the running site as a browser does: GET a page, then post it back with the page's own
''' hidden fields (__VIEWSTATE, __EVENTVALIDATION, ...), its other inputs, and the session cookie.
''' </summary>
Public Class SiteClient
    ''' <summary>
    ''' GetPage puts this root in front of any page name that does not start with "http".
    ''' </summary>
    Public Const Root As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' One container for every request, so the session cookie set by the first GET goes out on
    ''' later posts.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer
    ''' <summary>
    ''' Set by every Send to the final URL after redirects; PostBack resolves the form action
    ''' against it, so a page must be fetched first.
    ''' </summary>
    Public Property LastUrl As String

    Public Function GetPage(ByVal page As String) As String
        ' A Nothing body makes Send issue a GET.
        Return Send(If(page.StartsWith("http"), page, Root & page), Nothing)
    End Function

    ''' <summary>
    ''' Posts the last page back: its form fields as the page rendered them, then the given values;
    ''' target names the button (a submit input) or the control that raises __EVENTTARGET.
    ''' </summary>
    Public Function PostBack(ByVal html As String, ByVal target As String, Optional ByVal values As Dictionary(Of String, String) = Nothing, Optional ByVal isButton As Boolean = True) As String
        Dim fields As Dictionary(Of String, String) = FormFields(html)
        If isButton Then
            ' A browser sends only the clicked submit button's name, so its presence marks the
            ' click; the value is arbitrary.
            fields(target) = "x"
        Else
            ' Plays the part of __doPostBack for controls that post back through script.
            fields("__EVENTTARGET") = target
        End If
        If values IsNot Nothing Then
            For Each kv In values
                ' Given values are applied last, so they replace what the page rendered.
                fields(kv.Key) = kv.Value
            Next
        End If
        Dim action As Match = Regex.Match(html, "<form[^>]*action=""([^""]*)""", RegexOptions.IgnoreCase)
        ' Only the first form's action is used; entities such as &amp; are decoded before it is
        ' resolved against LastUrl, and without an action the post goes to LastUrl.
        Dim url As String = If(action.Success, New Uri(New Uri(LastUrl), WebUtility.HtmlDecode(action.Groups(1).Value)).ToString, LastUrl)
        ' EscapeDataString encodes spaces as %20, which form decoding accepts as well as "+".
        Dim body As String = String.Join("&", fields.Select(Function(f) Uri.EscapeDataString(f.Key) & "=" & Uri.EscapeDataString(f.Value)))
        Return Send(url, body)
    End Function

    ''' <summary>
    ''' The inputs a browser would send: text and hidden inputs, checked boxes, and the selected
    ''' (else first) option of each select.
    ''' </summary>
    Public Shared Function FormFields(ByVal html As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim tag As String = m.Value
            Dim name As String = Attr(tag, "name")
            Dim type As String = If(Attr(tag, "type"), "text").ToLower
            ' An input without a type counts as text; inputs without a name and button or file
            ' inputs are left out, as a browser leaves them out.
            If name Is Nothing OrElse type = "submit" OrElse type = "button" OrElse type = "image" OrElse type = "file" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(tag, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            ' A checked box with no value sends "on", as browsers do; a later field with the same
            ' name replaces an earlier one.
            fields(name) = If(Attr(tag, "value"), If(type = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(html, "<select\b[^>]*>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' The name is read from the opening tag alone, so an attribute inside an option cannot
            ' match.
            Dim name As String = Attr(m.Value.Substring(0, m.Value.IndexOf(">"c) + 1), "name")
            Dim options As MatchCollection = Regex.Matches(m.Groups(1).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            If name Is Nothing OrElse options.Count = 0 Then Continue For
            Dim chosen As Match = options.Cast(Of Match).FirstOrDefault(Function(o) Regex.IsMatch(o.Value, "\bselected\b", RegexOptions.IgnoreCase))
            ' An option without a value attribute sends an empty string.
            fields(name) = If(Attr(If(chosen, options(0)).Value, "value"), "")
        Next
        For Each m As Match In Regex.Matches(html, "<textarea\b[^>]*>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name As String = Attr(m.Value, "name")
            If name IsNot Nothing Then fields(name) = WebUtility.HtmlDecode(m.Groups(1).Value)
        Next
        Return fields
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\b" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        ' Returns Nothing when the attribute is absent, which lets callers tell a missing
        ' attribute from an empty one; only double-quoted values are found.
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Private Function Send(ByVal url As String, ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.CookieContainer = Cookies
        ' Redirects are followed, and ResponseUri below then holds where they ended.
        request.AllowAutoRedirect = True
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(body)
            Using s = request.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            LastUrl = response.ResponseUri.ToString
            Using reader As New IO.StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function
End Class
