''' <summary>
''' Drives the running page (./start.sh serves it at http://127.0.0.1:8080/) as a browser does: each
''' postback sends the form's fields back with the target and argument of the link or list used.
''' The sample rows are D, K, Q, S and T; records of the tests' own have codes that start with Z.
''' </summary>
Public Class DefaultPageTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own client and starts from
    ''' a fresh page load.
    ''' </summary>
    Private ReadOnly client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    ''' <summary>
    ''' Holds the HTML of the last response. Every helper below reads the fields, links and options
    ''' from it, and each postback replaces it, so steps must run in the order a user would click
    ''' them.
    ''' </summary>
    Private page As String

    ' Each run starts from the shipped table and sample rows, whatever an earlier failed run left.
    Shared Sub New()
        ' The shared constructor runs once, before the first test. The drop and the script's text
        ' go in one command, so the table must already exist for the drop to succeed.
        Using connection As New NpgsqlConnection("Host=localhost;Database=beds;Username=beds;Password=beds")
            connection.Open()
            Using command As New NpgsqlCommand("DROP TABLE BedTypes; " & IO.File.ReadAllText("BedTypes.sql"), connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub New()
        Open()
    End Sub

    Private Sub Open()
        ' A plain GET discards any edit or insert mode and view state held by the previous page.
        ' The tests use it to look again at what the database actually stored.
        page = client.GetStringAsync("Default.aspx").Result
    End Sub

    ' texts fill the page's text boxes in order; an error page fails the test.
    Private Sub PostBack(target As String, argument As String, listValue As String, texts As String())
        Dim form As New Dictionary(Of String, String)
        ' Hidden fields such as the view state are HTML-decoded before being copied back, because
        ' FormUrlEncodedContent applies its own encoding. The pattern only matches when the
        ' attributes come in the order type, name, id, value.
        For Each field As Match In Regex.Matches(page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
        Next
        Dim boxes = Regex.Matches(page, "<input type=""text""[^>]* name=""([^""]+)""")
        ' Texts go to the text boxes in document order, so Update with "ZV", "Zed double", "12.50"
        ' fills code, bed type and rate. Passing fewer texts than there are boxes throws
        ' IndexOutOfRangeException.
        For i = 0 To boxes.Count - 1
            form(boxes(i).Groups(1).Value) = texts(i)
        Next
        ' Nothing keeps the list's current selection, so clicking a link does not also change the
        ' chosen record.
        form("DropDownList1") = If(listValue, SelectedCode())
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        Dim response = client.PostAsync("Default.aspx", New FormUrlEncodedContent(form)).Result
        page = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, page)
    End Sub

    Private Sub Click(linkText As String, ParamArray texts As String())
        ' The link text must be the anchor's whole text; &#39; is the encoded apostrophe around
        ' the target and the argument. Click("4") finds the pager link for the fourth record.
        Dim link = Regex.Match(page, "__doPostBack\(&#39;([^&]*)&#39;,&#39;([^&]*)&#39;\)"">" & linkText & "<")
        Assert.True(link.Success, linkText & " is not on the page")
        PostBack(link.Groups(1).Value, link.Groups(2).Value, Nothing, texts)
    End Sub

    Private Sub Choose(code As String)
        PostBack("DropDownList1", "", code, {})
    End Sub

    Private Sub Insert(ParamArray texts As String())
        Click("New")
        Click("Insert", texts)
    End Sub

    Private Function Codes() As String()
        ' The optional selected attribute lets every option be listed, in page order.
        Return Regex.Matches(page, "<option (?:selected=""selected"" )?value=""([^""]*)""").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ' A browser sends the first option when none is marked selected.
    Private Function SelectedCode() As String
        Dim selected = Regex.Match(page, "<option selected=""selected"" value=""([^""]*)""")
        Return If(selected.Success, selected.Groups(1).Value, Codes().FirstOrDefault())
    End Function

    ' The code, bed type and weekend rate that the details view shows.
    Private Function Record() As String()
        ' Each details row has a label cell followed by a value cell; only the value is captured.
        Return Regex.Matches(page, "<tr>\s*<td>[^<]*</td><td>([^<]*)</td>").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Function Message() As String
        ' Returns an empty string when the label is missing or empty.
        Return Regex.Match(page, "<span id=""errorMessageLabel""[^>]*>([^<]*)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub OpenListsEveryBedTypeInCodeOrderAndShowsTheFirst()
        Assert.Equal({"D", "K", "Q", "S", "T"}, Codes())
        Assert.Equal({"D", "Double", "89.00"}, Record())
    End Sub

    <Fact>
    Public Sub ChoosingABedTypeShowsItsRecord()
        Choose("Q")
        Assert.Equal({"Q", "Queen", "99.00"}, Record())
    End Sub

    <Fact>
    Public Sub PagingMovesTheListToTheSameRecord()
        ' The fourth of D, K, Q, S, T is S, and the list must follow the pager to it.
        Click("4")
        Assert.Equal("S", Record()(0))
        Assert.Equal("S", SelectedCode())
    End Sub

    <Fact>
    Public Sub UpdateStoresTheNewValuesAndRenamesTheListItem()
        Insert("ZU", "Zed", "10.00")
        Choose("ZU")
        Click("Edit")
        Click("Update", "ZV", "Zed double", "12.50")
        Assert.Equal({"ZV", "Zed double", "12.50"}, Record())
        Assert.Contains("<option value=""ZV"">Zed double</option>", page)
        Assert.DoesNotContain("ZU", Codes())
        ' Deleting the test's own Z record keeps the other tests' code lists at the five sample
        ' rows.
        Click("Delete")
    End Sub

    <Fact>
    Public Sub EmptiedFieldCancelsTheUpdateEvenAfterASuccessfulInsert()
        Insert("ZC", "Zed", "10.00")
        Choose("ZC")
        Click("Edit")
        ' Each emptied field in turn must produce its own message. The reload then shows that none
        ' of these updates reached the database.
        Click("Update", "ZC", "Zed", "")
        Assert.Equal("You must enter a weekend rate", Message())
        Click("Update", "", "Zed", "12.00")
        Assert.Equal("You must enter a bed code", Message())
        Click("Update", "ZC", "", "12.00")
        Assert.Equal("You must enter a bed type", Message())
        Open()
        Choose("ZC")
        Assert.Equal({"ZC", "Zed", "10.00"}, Record())
        Click("Delete")
    End Sub

    <Fact>
    Public Sub UpdateRefusedByTheDatabaseShowsItsMessage()
        Click("Edit")
        ' Changing D's code to the existing K is expected to be refused by the database.
        Click("Update", "K", "Double", "89.00")
        Assert.StartsWith("The following error occured: ", Message())
        Open()
        Assert.Equal({"D", "Double", "89.00"}, Record())
    End Sub

    <Fact>
    Public Sub InsertAddsTheRecordToTheList()
        Insert("ZI", "Zed", "10.00")
        Assert.Contains("ZI", Codes())
        Choose("ZI")
        Assert.Equal({"ZI", "Zed", "10.00"}, Record())
        Click("Delete")
    End Sub

    <Fact>
    Public Sub InsertRefusedByTheDatabaseShowsItsMessage()
        ' D already exists, so the insert must fail and leave the list unchanged.
        Insert("D", "Zed", "10.00")
        Assert.StartsWith("The following error occured: ", Message())
        Assert.Equal({"D", "K", "Q", "S", "T"}, Codes())
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheShownRecord()
        Insert("ZD", "Zed", "10.00")
        Choose("ZD")
        Click("Delete")
        Assert.Equal({"D", "K", "Q", "S", "T"}, Codes())
        ' After the delete, the details view shows some other record.
        Assert.NotEqual("ZD", Record()(0))
    End Sub
End Class
