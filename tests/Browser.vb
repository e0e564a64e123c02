''' <summary> Drives the example page as a browser does: it keeps the session cookie and posts the form back. </summary>
Public Class Browser
    Private ReadOnly Cookies As New CookieContainer
    Public Html As String
    ''' <summary> The form's inputs as a browser posts them: enabled, checkboxes only when ticked, no buttons. </summary>
    Public Fields As Dictionary(Of String, String)

    ''' <summary> Opens the page on one activity. </summary>
    Public Sub New(ByVal acmNo As Integer)
        Load(Nothing)
        SetField("TBAcmNo", acmNo.ToString)
    End Sub

    Public Sub SetField(ByVal id As String, ByVal value As String)
        Fields(FullName(id)) = value
    End Sub

    ''' <summary> Sets the input of one grid column in the row at index. </summary>
    Public Sub SetRow(ByVal column As String, ByVal index As Integer, ByVal value As String)
        Fields(Names("ctl_" & column)(index)) = value
    End Sub

    Public Sub Click(ByVal id As String)
        Dim body = String.Join("&", Fields.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value)))
        Load(body & "&" & WebUtility.UrlEncode(FullName(id)) & "=x")
    End Sub

    ''' <summary> The values of one grid column, or of the total, row by row: an input's value or a label's text. </summary>
    Public Function Column(ByVal name As String) As String()
        Return Regex.Matches(Html, "<(input|span)[^>]* id=""[^""]*_ctl_" & name & "(_\d+)?""[^>]*>([^<]*)").Cast(Of Match).
            Select(Function(m) If(m.Groups(1).Value = "span", m.Groups(3).Value, Attr(m.Value, "value"))).ToArray
    End Function

    Public Function Editable(ByVal column As String) As Boolean
        Return Names("ctl_" & column).All(Function(n) Fields.ContainsKey(n))
    End Function

    ''' <summary> The message the page shows. </summary>
    Public Function Message() As String
        Return Regex.Match(Html, "id=""LblMsg"">([^<]*)<").Groups(1).Value
    End Function

    ''' <summary> The names of the inputs whose ID is id, in the order of the page. </summary>
    Private Function Names(ByVal id As String) As String()
        Return Regex.Matches(Html, "<input[^>]*>").Cast(Of Match).Select(Function(m) Attr(m.Value, "name")).
            Where(Function(n) n = id OrElse n.EndsWith("$" & id)).ToArray
    End Function

    Private Function FullName(ByVal id As String) As String
        Return Names(id)(0)
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    Private Sub Load(ByVal body As String)
        Dim request = CType(WebRequest.Create("http://127.0.0.1:8080/Default.aspx"), HttpWebRequest)
        request.CookieContainer = Cookies
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New IO.StreamWriter(request.GetRequestStream)
                writer.Write(body)
            End Using
        End If
        Using response = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream)
            Html = reader.ReadToEnd
        End Using
        Fields = New Dictionary(Of String, String)
        For Each tag In Regex.Matches(Html, "<input[^>]*>").Cast(Of Match).Select(Function(m) m.Value)
            Dim type = Attr(tag, "type")
            If type = "submit" OrElse tag.Contains("disabled") OrElse (type = "checkbox" AndAlso Not tag.Contains("checked")) Then Continue For
            Fields(Attr(tag, "name")) = If(type = "checkbox", "on", Attr(tag, "value"))
        Next
    End Sub
End Class
