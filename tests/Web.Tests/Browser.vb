Imports System.Collections.Specialized
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Uses a page as a browser does: GET, then postbacks with the form's hidden fields; keeps the
''' session cookie and shows redirects instead of following them.
''' </summary>
Public Class Browser
    ''' <summary>
    ''' The DRALELIA_WEB environment variable overrides the web address; otherwise the tests expect
    ''' the application on a local port.
    ''' </summary>
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("DRALELIA_WEB"), "http://127.0.0.1:8080/")
    ''' <summary>
    ''' DRALELIA_DB overrides the connection string in the same way, falling back to a local SQL
    ''' Server instance.
    ''' </summary>
    Public Shared ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("DRALELIA_DB"), "Data Source=127.0.0.1,14330;Initial Catalog=DraleLia;User ID=lp;Password=lp;Encrypt=false")

    ''' <summary>
    ''' Each instance has its own container, so one Browser is one session, and every Get and
    ''' PostBack on it carries the same cookies.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer()
    Public Property Url As String
    Public Property Html As String
    Public Property Status As Integer
    Public Property Location As String

    Public Function [Get](path As String) As Browser
        Return Send(BaseUrl & path, Nothing)
    End Function

    ''' <summary>Posts the form back: its hidden fields, then the given name/value pairs.</summary>
    Public Function PostBack(ParamArray fields As String()) As Browser
        Dim form As New NameValueCollection()
        ' The pattern only matches hidden inputs written in the order type, name, id, value;
        ' inputs with other attribute orders are left out of the form.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(m.Groups(1).Value) = HttpUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' a list posts its selected entry
        For Each sel As Match In Regex.Matches(Html, "<select name=""([^""]+)""(.*?)</select>", RegexOptions.Singleline)
            ' A list with no option marked selected posts nothing, unless a name/value pair passed
            ' in sets it.
            Dim chosen = Regex.Match(sel.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If chosen.Success Then form(sel.Groups(1).Value) = HttpUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        ' Arguments come as name, value pairs and are applied last, so they override any hidden
        ' field or list selection of the same name; an odd count fails when fields(i + 1) is read.
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Dim body As New StringBuilder()
        For Each k As String In form.Keys
            If body.Length > 0 Then body.Append("&")
            body.Append(HttpUtility.UrlEncode(k)).Append("=").Append(HttpUtility.UrlEncode(form(k)))
        Next
        ' The form's action is usually relative and HTML-escaped, so it is decoded and resolved
        ' against the URL of the current page; with no form found it resolves to that URL itself.
        Dim action As String = Regex.Match(Html, "<form method=""post"" action=""([^""]*)""").Groups(1).Value
        Return Send(New Uri(New Uri(Url), HttpUtility.HtmlDecode(action)).ToString(), body.ToString())
    End Function

    Private Function Send(target As String, body As String) As Browser
        Dim req = CType(WebRequest.Create(target), HttpWebRequest)
        req.CookieContainer = cookies
        ' Redirects are left unfollowed so that tests can check the 302 status and its Location
        ' header.
        req.AllowAutoRedirect = False
        req.Timeout = 120000
        If body IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Dim bytes = Encoding.UTF8.GetBytes(body)
            Using s = req.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Status = CInt(resp.StatusCode)
            Location = resp.Headers("Location")
            Using r As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                Html = r.ReadToEnd()
            End Using
        End Using
        ' Url is the address requested, not a redirect target, and later postbacks resolve the
        ' form action against it.
        Url = target
        Return Me
    End Function

    ''' <summary>The texts of the cells of the grid's rows.</summary>
    Public Function GridRows() As List(Of String())
        Dim rows As New List(Of String())
        ' Only the first rgMasterTable is read; with none, the table text is empty and the result
        ' is an empty list.
        Dim table As String = Regex.Match(Html, "<table class=""rgMasterTable"">(.*?)</table>", RegexOptions.Singleline).Groups(1).Value
        ' Only rows written exactly as "<tr>" match, and rows with no td cells, such as a header
        ' row of th cells, are skipped.
        For Each tr As Match In Regex.Matches(table, "<tr>(.*?)</tr>", RegexOptions.Singleline)
            Dim cells = Regex.Matches(tr.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline)
            If cells.Count = 0 Then Continue For
            rows.Add(cells.Cast(Of Match)().Select(Function(c) HttpUtility.HtmlDecode(c.Groups(1).Value)).ToArray())
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Each call opens and closes its own connection and runs the SQL text exactly as given.
    ''' </summary>
    Public Shared Sub Exec(sql As String)
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Call New SqlCommand(sql, c).ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function Scalar(sql As String) As Object
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            ' Returns the first column of the first row, or Nothing when the query returns no
            ' rows.
            Return New SqlCommand(sql, c).ExecuteScalar()
        End Using
    End Function
End Class
