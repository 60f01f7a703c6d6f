Imports System.Data
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Puts rows into the site's database and requests the page that start.sh serves on 127.0.0.1:8080.
Public Module Site
    ''' <summary>
    ''' Each query string is appended directly, which is why the address ends with a question mark.
    ''' </summary>
    Public Const Page As String = "http://127.0.0.1:8080/SearchTranferOrRequestDocument.aspx?"
    ' The document type of the page's documentTypeID; staff role 1 has inventories 1 and 2 for it.
    Public Const T As Integer = 1002
    ' The value of ddlInv's "Select All:" entry for staff role 1.
    Public Const SelectAll As String = "-1,1,2"
    ''' <summary>
    ''' Redirects are not followed, so a 302 from the page reaches the test. One client serves every
    ''' request.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
    Private ReadOnly Db As New CDBUtil
    ''' <summary>
    ''' A single connection is opened on first use and kept for the whole run. This shared state,
    ''' and Reset's emptying of shared tables, depend on tests running one at a time.
    ''' </summary>
    Private cnn As MySqlConnection
    ''' <summary>
    ''' This counter is never reset, so Doc's IDs keep rising across tests. Reset empties document,
    ''' so the IDs never collide.
    ''' </summary>
    Private nextID As Integer
    ' The tables of schema.sql.
    Public ReadOnly Tables As String() = {"inventory", "staffroleinventory", "inventoryview", "document", "documentbatch", "documentbatchdetail", "ipconnection", "programproperty"}

    ''' <summary>
    ''' Later calls return the same open connection, and nothing here closes it.
    ''' </summary>
    Public Function Connection() As MySqlConnection
        If cnn Is Nothing Then
            cnn = New MySqlConnection("Server=127.0.0.1;Database=inventory;Uid=inventory;Pwd=inventory;SslMode=Disabled;CharSet=utf8mb4")
            cnn.Open()
        End If
        Return cnn
    End Function

    Public Sub Sql(ByVal statement As String, ByVal ParamArray nameValues() As Object)
        Db.Execute(statement, Connection(), nameValues)
    End Sub

    ''' <summary>
    ''' Reads the first column of the first row, so the query must return at least one row, as
    ''' SELECT COUNT(*) does.
    ''' </summary>
    Public Function Count(ByVal query As String) As Integer
        Return CInt(Db.List(query, Connection()).Rows(0)(0))
    End Function

    ' Empties the tables of db; inventories 1 to 4, role 1 has 1 and 2 for type T, and T goes 1 -> 2, 1 -> 3, 2 -> 1.
    Public Sub Reset(Optional ByVal db As String = "inventory")
        ' Empties every table in Tables within the schema named by db, before the base rows are
        ' inserted again.
        For Each table In Tables
            Sql("DELETE FROM " & db & "." & table)
        Next
        Sql("INSERT INTO " & db & ".inventory VALUES (1, 'Main store'), (2, 'Branch A'), (3, 'Branch B'), (4, 'Outside')")
        Sql("INSERT INTO " & db & ".staffroleinventory VALUES (1, @t, 1), (1, @t, 2)", "@t", T)
        Sql("INSERT INTO " & db & ".inventoryview VALUES (1, @t, 2), (1, @t, 3), (2, @t, 1)", "@t", T)
    End Sub

    ' A document of shop 1 dated days from now; returns its ID.
    Public Function Doc(ByVal number As String, ByVal type As Integer, ByVal status As Integer, ByVal fromInv As Integer, ByVal toInv As Integer,
                        Optional ByVal days As Integer = 0, Optional ByVal delivery As Boolean = False, Optional ByVal refID As Object = Nothing, Optional ByVal db As String = "inventory") As Integer
        ' The counter is increased before the insert so the returned ID belongs to the row just
        ' written. The first call of a run gives 1.
        nextID += 1
        ' A Nothing refID becomes DBNull, and the IF then leaves RefDocumentShopID NULL as well;
        ' otherwise the reference points to shop 1. The date keeps the time of day, so days:=-40
        ' is exactly 40 days before now.
        Sql("INSERT INTO " & db & ".document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, InventoryID, ToInventoryID, IsDelivery, RefDocumentID, RefDocumentShopID)" &
            " VALUES (@id, 1, @type, @number, @date, @status, @from, @to, @delivery, @ref, IF(@ref IS NULL, NULL, 1))",
            "@id", nextID, "@type", type, "@number", number, "@date", Now.AddDays(days), "@status", status, "@from", fromInv, "@to", toInv, "@delivery", delivery, "@ref", If(refID, DBNull.Value))
        Return nextID
    End Function

    Public Sub Batch(ByVal id As Integer, ByVal number As String, ByVal type As Integer, ByVal status As Integer, ByVal inv As Integer, Optional ByVal days As Integer = 0)
        ' Unlike Doc, the caller chooses the ID, and the date is cut to midnight. The last column
        ' is written as an empty string.
        Sql("INSERT INTO documentbatch VALUES (@id, 1, @type, @number, @date, @status, @inv, '')", "@id", id, "@type", type, "@number", number, "@date", Now.AddDays(days).Date, "@status", status, "@inv", inv)
    End Sub

    Public Function GetPage(ByVal query As String) As String
        ' Blocks on the task. GetStringAsync throws on a non-success status, so a server error
        ' fails the test at this point.
        Return Client.GetStringAsync(Page & query).Result
    End Function

    ' Posts html's form back as a browser would, with fields (name, value, name, value...) in place of those of their names.
    Public Function PostBack(ByVal query As String, ByVal html As String, ByVal ParamArray fields() As String) As HttpResponseMessage
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        ' Hidden inputs carry ASP.NET's view state and event fields. The pattern needs
        ' type="hidden" to be the first attribute.
        For Each input As Match In Regex.Matches(html, "<input type=""hidden""[^>]*>")
            pairs.Add(New KeyValuePair(Of String, String)(Attribute(input.Value, "name"), Attribute(input.Value, "value")))
        Next
        ' Each select adds its currently selected value. Text boxes and checkboxes are not
        ' collected, so they are posted only when they are named in fields.
        For Each list As Match In Regex.Matches(html, "<select name=""([^""]+)""")
            pairs.Add(New KeyValuePair(Of String, String)(list.Groups(1).Value, Selected(html, list.Groups(1).Value)))
        Next
        Dim names As New List(Of String)
        ' Pairs are read two at a time up to Length - 2, so an odd trailing name is ignored.
        For i As Integer = 0 To fields.Length - 2 Step 2
            names.Add(fields(i))
        Next
        ' Named fields replace the page's own values. For "__EVENTTARGET", "btnBack", the page's
        ' hidden __EVENTTARGET is dropped and the new pair is appended.
        pairs.RemoveAll(Function(p) names.Contains(p.Key))
        For i As Integer = 0 To fields.Length - 2 Step 2
            pairs.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        ' Both keys and values are URL-encoded, as a browser's form post would be.
        Dim body = String.Join("&", pairs.Select(Function(p) WebUtility.UrlEncode(p.Key) & "=" & WebUtility.UrlEncode(p.Value)))
        Return Client.PostAsync(Page & query, New StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")).Result
    End Function

    Public Function Body(ByVal response As HttpResponseMessage) As String
        ' Reads the body whatever the status code is.
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Public Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' The leading \s stops a name from matching the end of a longer attribute name. A missing
        ' attribute gives an empty string, and entities such as &amp; are decoded.
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    Private Function OptionTags(ByVal html As String, ByVal listName As String) As MatchCollection
        ' Singleline lets .*? span lines, and the match stops at the first </select>, so the list
        ' name must match exactly. Group 1 holds an option's attributes and group 2 its text; an
        ' option that contains tags is skipped.
        Dim list = Regex.Match(html, "<select name=""" & listName & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(list, "<option([^>]*)>([^<]*)</option>")
    End Function

    Public Function Options(ByVal html As String, ByVal listName As String) As String()
        Return OptionTags(html, listName).Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(2).Value)).ToArray()
    End Function

    ' The selected value of the list, or its first.
    Public Function Selected(ByVal html As String, ByVal listName As String) As String
        Dim tags = OptionTags(html, listName).Cast(Of Match)
        ' Any option whose attributes contain "selected" wins. Without one, the first option
        ' counts, as a browser would submit it. A missing list gives "".
        Dim chosen = If(tags.FirstOrDefault(Function(m) m.Groups(1).Value.Contains("selected")), tags.FirstOrDefault())
        Return If(chosen Is Nothing, "", Attribute(chosen.Groups(1).Value, "value"))
    End Function

    ' The result table that ShowReport draws.
    Public Function Results(ByVal html As String) As String
        ' Runs from the responseText div to the first </table> after it, and is empty when the
        ' page has no such div.
        Return Regex.Match(html, "<div id=""responseText"">.*?</table>", RegexOptions.Singleline).Value
    End Function

    ' The document and batch numbers (IN1, OUT2, HQ1...) in the result table.
    Public Function Listed(ByVal html As String) As String()
        ' Distinct drops numbers that appear more than once, and sorting makes the expected arrays
        ' independent of row order. Numbers such as TRX9 and P501 do not match.
        Return Regex.Matches(Results(html), "\b(IN|OUT|HQ|LOC)\d+\b").Cast(Of Match).Select(Function(m) m.Value).Distinct().OrderBy(Function(s) s).ToArray()
    End Function
End Module
