Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Opens the page and posts it back as a browser does: cookies, and every field of the form as
''' the last response left it (hidden fields, text boxes, checked radio buttons, selected
''' options), with the values a test sets and the button it clicks.
''' </summary>
Public Class PageClient
    ''' <summary>
    ''' The page under test on the local web host. Open adds the query string to it.
    ''' </summary>
    Public Const BaseUrl As String = "http://127.0.0.1:8080/Promotion_link.aspx"
    ''' <summary>
    ''' Markup of the last response. Post reads the form from it, and Panel, Text, Caption, Checked,
    ''' Value, Selected and Options all query it.
    ''' </summary>
    Public Html As String
    ''' <summary>
    ''' Set by Open and reused by every later Post, so postbacks go to the page with the same query
    ''' string.
    ''' </summary>
    Private Url As String
    ''' <summary>
    ''' One container per client keeps the session cookie across requests. Session state, such as
    ''' the language chosen on Open, therefore carries into each Post.
    ''' </summary>
    Private Cookies As New CookieContainer

    Public Sub Open(ByVal Query As String)
        ' The query is appended as given, with no escaping.
        Url = BaseUrl & "?" & Query
        Html = Send("GET", Nothing)
    End Sub

    ''' <summary>
    ''' Values are "name=value"; a name given replaces what the form holds under it, and
    ''' "name=" leaves it empty.
    ''' </summary>
    Public Sub Post(ByVal Button As String, ByVal ParamArray Values() As String)
        ' Starts from the form exactly as the last response rendered it.
        Dim fields As List(Of String()) = FormFields()
        For Each value As String In Values
            ' Every name is removed in a first pass, before anything is added. This lets repeated
            ' names such as MemberGroup=1 and MemberGroup=3 both be posted; removing while adding
            ' would drop the first.
            Dim name As String = value.Split("="c)(0)
            fields.RemoveAll(Function(f) f(0) = name)
        Next
        For Each value As String In Values
            ' The value is split at the first "=" only, so a value may itself contain "=".
            Dim parts() As String = value.Split(New Char() {"="c}, 2)
            ' An empty value adds nothing. For example, "Coupon=" posts no Coupon field at all,
            ' just like a list with nothing selected.
            If parts(1) <> "" Then fields.Add(parts)
        Next
        ' The clicked button is posted with the value "x". FormFields skips submit inputs, so this
        ' is the only button the server sees.
        fields.Add(New String() {Button, "x"})
        Dim body As New List(Of String)
        For Each f As String() In fields
            body.Add(Uri.EscapeDataString(f(0)) & "=" & Uri.EscapeDataString(f(1)))
        Next
        Html = Send("POST", String.Join("&", body))
    End Sub

    Private Function Send(ByVal Method As String, ByVal Body As String) As String
        Dim request As HttpWebRequest = WebRequest.Create(Url)
        request.Method = Method
        request.CookieContainer = Cookies
        request.UserAgent = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36"
        ' Only a POST carries a body. Open passes Nothing and sends a plain GET.
        If Body IsNot Nothing Then
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(Body)
            Using stream As IO.Stream = request.GetRequestStream()
                stream.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim response As WebResponse
        Try
            response = request.GetResponse()
        Catch ex As WebException When ex.Response IsNot Nothing
            ' A server error page: its text tells what failed.
            Throw New Exception(New IO.StreamReader(ex.Response.GetResponseStream()).ReadToEnd())
        End Try
        ' The response is read as UTF-8, so non-Latin texts compare as the tests write them.
        Using reader As New IO.StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

    Private Function FormFields() As List(Of String())
        Dim fields As New List(Of String())
        ' Every input tag is taken by pattern, which assumes tags written as "<input " followed by
        ' attributes on one tag.
        For Each m As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim kind As String = Attr(m.Value, "type")
            ' Buttons are left out here; Post adds the one being clicked.
            If kind = "submit" Then Continue For
            ' Only checked radio buttons are posted. A group with none checked sends nothing, and
            ' Value returns Nothing for it.
            If kind = "radio" AndAlso Not m.Value.Contains("checked=""checked""") Then Continue For
            fields.Add(New String() {Attr(m.Value, "name"), WebUtility.HtmlDecode(Attr(m.Value, "value"))})
        Next
        ' Singleline lets a list span several lines. The lazy match stops at the first closing
        ' tag, so each match is one list.
        For Each m As Match In Regex.Matches(Html, "<select [^>]*>.*?</select>", RegexOptions.Singleline)
            ' The pattern expects selected before value, the order the page renders. Each selected
            ' option adds one field under the list's name.
            For Each o As Match In Regex.Matches(m.Value, "<option selected=""selected"" value=""([^""]*)""")
                fields.Add(New String() {Attr(m.Value, "name"), WebUtility.HtmlDecode(o.Groups(1).Value)})
            Next
        Next
        Return fields
    End Function

    Private Shared Function Attr(ByVal Tag As String, ByVal Name As String) As String
        ' The leading space keeps a name from matching the tail of a longer attribute name. A
        ' missing attribute gives an empty string.
        Return Regex.Match(Tag, " " & Name & "=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>The id of the one panel table shown.</summary>
    Public Function Panel() As String
        ' A shown panel is the table rendered with an empty display style. Exactly one must be
        ' shown, or the test fails here.
        Dim shown As MatchCollection = Regex.Matches(Html, "<table id=""(\w+)"" style=""display:;""")
        Assert.AreEqual(1, shown.Count, "panels shown")
        Return shown(0).Groups(1).Value
    End Function

    Public Function Text(ByVal ID As String) As String
        ' Takes the first span with that id, decoded. The result is empty when no such span
        ' exists.
        Return WebUtility.HtmlDecode(Regex.Match(Html, "<span id=""" & ID & """[^>]*>(.*?)</span>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    ''' <summary>The text of the label for a radio button.</summary>
    Public Function Caption(ByVal ID As String) As String
        ' Matches the label rendered for the input with that id. The index suffix of a list's
        ' radio buttons counts from 0.
        Return WebUtility.HtmlDecode(Regex.Match(Html, "<label for=""" & ID & """>(.*?)</label>").Groups(1).Value)
    End Function

    Public Function Checked(ByVal ID As String) As Boolean
        ' The checked attribute must appear after the id within the same input tag.
        Return Regex.IsMatch(Html, "<input id=""" & ID & """[^>]*checked=""checked""")
    End Function

    Public Function Value(ByVal Name As String) As String
        ' Gives Nothing when the form has no field of that name, such as a radio group with
        ' nothing checked. When several fields share the name, the first is returned.
        Return FormFields().Find(Function(f) f(0) = Name)?(1)
    End Function

    ''' <summary>The selected values of a list, joined by commas.</summary>
    Public Function Selected(ByVal Name As String) As String
        ' Gives an empty string when nothing is selected. For example, two selected staff roles 1
        ' and 3 read "1,3".
        Return String.Join(",", FormFields().FindAll(Function(f) f(0) = Name).ConvertAll(Function(f) f(1)))
    End Function

    Public Function Options(ByVal Name As String) As Integer
        ' Counts every option in the first list with that name. A missing list gives 0.
        Return Regex.Matches(Regex.Match(Html, "<select name=""" & Name & """.*?</select>", RegexOptions.Singleline).Value, "<option").Count
    End Function
End Class

''' <summary>Arranges and reads rows through MySql.Data, on the page's database.</summary>
Public Module Db
    Public Const ConnectionString As String = "Server=127.0.0.1;Port=3306;Database=pos;Uid=pos;Pwd=pos;SslMode=None"

    Public Sub Execute(ByVal SQL As String, ByVal ParamArray Params() As MySqlParameter)
        ' Each call opens its own connection, and Using closes it even when the statement fails.
        Using cnn As New MySqlConnection(ConnectionString)
            cnn.Open()
            Dim cmd As New MySqlCommand(SQL, cnn)
            cmd.Parameters.AddRange(Params)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Rows(ByVal SQL As String, ByVal ParamArray Params() As MySqlParameter) As DataTable
        Using cnn As New MySqlConnection(ConnectionString)
            Dim table As New DataTable
            ' The adapter opens the closed connection for the query and closes it again.
            Dim adapter As New MySqlDataAdapter(SQL, cnn)
            adapter.SelectCommand.Parameters.AddRange(Params)
            adapter.Fill(table)
            Return table
        End Using
    End Function

    Public Function Group(ByVal PriceGroupID As Integer) As DataRow
        ' Rows(0) throws when the price group does not exist, which fails the test at that point.
        Return Rows("SELECT * FROM PromotionPriceGroup WHERE PriceGroupID=@ID", New MySqlParameter("@ID", PriceGroupID)).Rows(0)
    End Function

    ''' <summary>The LinkIDs of a price group, in order, joined by commas.</summary>
    Public Function Links(ByVal PriceGroupID As Integer) As String
        Dim values As New List(Of String)
        ' Ordering by LinkID makes the joined string stable, so expected values are written in
        ' ascending order.
        For Each r As DataRow In Rows("SELECT LinkID FROM PromotionLink WHERE PriceGroupID=@ID ORDER BY LinkID", New MySqlParameter("@ID", PriceGroupID)).Rows
            values.Add(r("LinkID").ToString)
        Next
        Return String.Join(",", values)
    End Function

    Public Function Count(ByVal Table As String, ByVal PriceGroupID As Integer) As Integer
        ' Counts the group's rows in the named table. No rows gives 0.
        Return Rows("SELECT * FROM " & Table & " WHERE PriceGroupID=@ID", New MySqlParameter("@ID", PriceGroupID)).Rows.Count
    End Function
End Module
