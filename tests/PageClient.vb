Imports MySql.Data.MySqlClient

'Opens the page started by start.sh as a browser would, in a session of its own, and posts its form back.
Public Class PageClient
    Private Const ConnectionString As String = "server=127.0.0.1;database=inventory;uid=inventory;pwd=inventory;charset=utf8mb4;SslMode=None;Allow User Variables=true"
    ''' <summary>
    ''' Every request of this client shares it, so the page sees one session across Open and Post. A
    ''' new PageClient starts a new session.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer
    ''' <summary>
    ''' Open sets it and each Post reuses it, so Post always posts back to the last opened page.
    ''' </summary>
    Private url As String
    Public Property Html As String
    Public Property Location As String

    'the sample rows, loaded once before the first test
    Shared Sub New()
        ' The shared constructor runs once, before the first PageClient is made, and sends the
        ' whole of sample.sql as one command.
        Using cnn As MySqlConnection = OpenConnection()
            Call New MySqlCommand(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "sample.sql")), cnn).ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function OpenConnection() As MySqlConnection
        Dim cnn As New MySqlConnection(ConnectionString)
        cnn.Open()
        Return cnn
    End Function

    Public Function Open(ByVal query As String) As String
        url = "http://127.0.0.1:8080/SearchDocument.aspx?" & query
        Return Send(Nothing)
    End Function

    'the form's hidden fields and selected options, with these name and value pairs changed
    Public Function Post(ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        ' Starts from the hidden fields the page rendered, HTML-decoded, so the page receives its
        ' own state back.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(Html, "<select name=""([^""]+)""")
            ' A select with no options is skipped, as a browser sends nothing for it.
            If Options(m.Groups(1).Value).Length > 0 Then form(m.Groups(1).Value) = Selected(m.Groups(1).Value)
        Next
        ' Names and values alternate, so Post("ddlVendor", "2") sets ddlVendor to 2 over whatever
        ' was selected. An odd count throws on the missing value.
        For c As Integer = 0 To fields.Length - 1 Step 2
            form(fields(c)) = fields(c + 1)
        Next
        ' Keys are sent as they are, and only values are escaped.
        Return Send(String.Join("&", form.Select(Function(f) f.Key & "=" & Uri.EscapeDataString(f.Value))))
    End Function

    Private Function Send(ByVal body As String) As String
        Dim request As HttpWebRequest = WebRequest.Create(url)
        request.CookieContainer = cookies
        ' Redirects are not followed, so a redirect's target stays readable in Location.
        request.AllowAutoRedirect = False
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        ' GetResponse throws WebException for an error status, which fails the test.
        Using response As HttpWebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Location = response.Headers("Location")
            Html = reader.ReadToEnd()
        End Using
        Return Html
    End Function

    Private Function SelectHtml(ByVal name As String) As String
        ' Singleline lets .*? span lines, and the lazy match stops at the first </select>.
        Return Regex.Match(Html, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
    End Function

    Public Function Options(ByVal name As String) As String()
        Return Regex.Matches(SelectHtml(name), "<option[^>]* value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    'the selected option's value, else the first one's, as a browser sends it
    Public Function Selected(ByVal name As String) As String
        ' Accepts both attribute orders of a selected option. Only one of groups 2 and 3 matches,
        ' so joining them yields its value.
        Dim m As Match = Regex.Match(SelectHtml(name), "<option (selected=""selected"" value=""([^""]*)""|value=""([^""]*)"" selected)")
        ' With nothing selected and no options, indexing the first option throws.
        Return If(m.Success, m.Groups(2).Value & m.Groups(3).Value, Options(name)(0))
    End Function

    'the result table's rows, each as its cells' text
    Public Function Rows() As String()()
        ' Only rows with class row0 or row1 count, and the tags inside each cell are removed.
        Return Regex.Matches(Html, "<tr class=""row[01]"" >(.*?)</tr>").Cast(Of Match).Select(
            Function(row) Regex.Matches(row.Groups(1).Value, "<td[^>]*>(.*?)</td>").Cast(Of Match).Select(
                Function(cell) Regex.Replace(cell.Groups(1).Value, "<[^>]+>", "")).ToArray()).ToArray()
    End Function

    Public Function Documents() As String()
        ' The second cell is the document number.
        Return Rows().Select(Function(r) r(1)).ToArray()
    End Function

    'the addresses that the result table's links open in the opener
    Public Function Links() As String()
        ' The addresses are HTML-decoded so that &amp; becomes &.
        Return Regex.Matches(Html, "location.href='([^']*)'").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function
End Class
