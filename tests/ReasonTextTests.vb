''' <summary>
''' Drives the pages as a browser does, through the site that start.sh serves; rows are set up
''' and read with MySql.Data. One class, so that the tests run one after another.
''' </summary>
Public Class ReasonTextTests
    ''' <summary>
    ''' Every test needs the site already served at this address; nothing here starts it.
    ''' </summary>
    Const Site As String = "http://127.0.0.1:8080/"
    Const Page As String = Site & "Preferences/ReasonText.aspx"

    ''' <summary>
    ''' Redirects are not followed, so a test can see the 302 answer and its Location header. The
    ''' one client is shared by all tests.
    ''' </summary>
    Shared ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})

    ''' <summary>
    ''' Reads the same POSMySQL connection string the site uses, from src/Web.config four folders
    ''' above the test output folder.
    ''' </summary>
    Shared ReadOnly ConnectionString As String = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "Web.config")) _
        .Descendants("add").First(Function(a) a.Attribute("name").Value = "POSMySQL").Attribute("connectionString").Value

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts with no reasons and with
        ' groups 1 Void and 2 Refund.
        Execute("DELETE FROM reasontext; DELETE FROM reasontextgroup; INSERT INTO reasontextgroup VALUES (1,'Void'),(2,'Refund')")
    End Sub

    Private Shared Sub Execute(ByVal sql As String)
        Using cnn As New MySqlConnection(ConnectionString), cmd As New MySqlCommand(sql, cnn)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The reason's row as "group|text|ordering|deleted", or Nothing.</summary>
    Private Shared Function Row(ByVal reasonId As Integer) As String
        ' Returns Nothing when no row matches, because ExecuteScalar gives Nothing and CStr keeps
        ' it. For row (8,2,'New reason',5,0) it gives "2|New reason|5|0".
        Using cnn As New MySqlConnection(ConnectionString), cmd As New MySqlCommand("SELECT CONCAT_WS('|',ReasonGroupID,ReasonText,Ordering,Deleted) FROM reasontext WHERE ReasonId=@id", cnn)
            cmd.Parameters.AddWithValue("@id", reasonId)
            cnn.Open()
            Return CStr(cmd.ExecuteScalar())
        End Using
    End Function

    Private Shared Function Connections() As Integer
        ' The server's count of connections opened since it started only grows, so the difference
        ' between two reads counts new connections. This query's own connection is counted too.
        Using cnn As New MySqlConnection(ConnectionString), cmd As New MySqlCommand("SELECT VARIABLE_VALUE FROM information_schema.GLOBAL_STATUS WHERE VARIABLE_NAME='CONNECTIONS'", cnn)
            cnn.Open()
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    Private Shared Function GetPage(ByVal url As String) As String
        ' Blocks on the task. Any answer other than 200, a redirect included, fails the calling
        ' test here.
        Dim response = Client.GetAsync(url).Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Posts the page's own __VIEWSTATE and __EVENTVALIDATION back with the fields and the button.</summary>
    Private Shared Function PostBack(ByVal url As String, ByVal button As String, ByVal group As String, ByVal text As String, ByVal ordering As String) As HttpResponseMessage
        ' Fetches the form first, so the posted view state and event validation are current. A
        ' hidden field that is missing is posted as an empty string.
        Dim html = GetPage(url)
        Dim fields As New Dictionary(Of String, String)
        For Each name In {"__VIEWSTATE", "__EVENTVALIDATION"}
            fields(name) = WebUtility.HtmlDecode(Regex.Match(html, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value)
        Next
        ' The button is posted as its name minus the first three characters, so "btnSave" posts
        ' "Save".
        fields(button) = button.Substring(3)
        fields("ddlReasonGroup") = group
        fields("txtReasonText") = text
        fields("txtOrdering") = ordering
        Return Client.PostAsync(url, New FormUrlEncodedContent(fields)).Result
    End Function

    Private Shared Sub AssertRedirectedToList(ByVal response As HttpResponseMessage)
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.EndsWith("/ReasonText.aspx", response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub List_ShowsUndeletedReasonsUnderTheirGroupInOrdering()
        ' Columns are ReasonId, ReasonGroupID, ReasonText, Ordering, Deleted. Row 4 is marked
        ' deleted and must not be listed.
        Execute("INSERT INTO reasontext VALUES (1,2,'Second',2,0),(2,2,'First',1,0),(3,1,'Voided',1,0),(4,2,'Gone',0,1)")

        Dim html = GetPage(Page)

        Assert.Contains("<option value=""1"">Void</option>", html)
        Assert.Contains("<option value=""2"">Refund</option>", html)
        Dim order = {"<b>Void</b>", "&nbsp;Voided<", "<b>Refund</b>", "&nbsp;First<", "&nbsp;Second<"}.Select(Function(s) html.IndexOf(s)).ToArray()
        ' A missing marker gives -1, which breaks the ascending order, so each group and text must
        ' appear in the order Void, Voided, Refund, First, Second.
        Assert.True(order(0) >= 0 AndAlso order.SequenceEqual(order.OrderBy(Function(i) i)), String.Join(",", order))
        Assert.DoesNotContain("Gone", html)

        ' The page hands its connection back to the pool, so more requests open no new ones.
        Dim before = Connections()
        For i = 1 To 20
            GetPage(Page)
        Next
        ' Up to 2 new connections are allowed: one is the second Connections call itself.
        Assert.InRange(Connections() - before, 0, 2)
    End Sub

    <Fact>
    Public Sub Save_InsertsTheNextIdAndRejectsAnEmptyText()
        ' Id 7 is deleted, yet the new reason is expected as id 8.
        Execute("INSERT INTO reasontext VALUES (7,1,'Old',1,1)")

        Dim html = PostBack(Page, "btnSave", "2", "New reason", "5").Content.ReadAsStringAsync().Result

        Assert.Equal("2|New reason|5|0", Row(8))
        Assert.Contains("&nbsp;New reason<", html)

        ' An empty text must show the error and insert nothing, so id 9 stays absent.
        html = PostBack(Page, "btnSave", "1", "", "1").Content.ReadAsStringAsync().Result

        Assert.Contains("Invalid reason text.", html)
        Assert.Null(Row(9))
    End Sub

    <Fact>
    Public Sub Edit_FillsTheFormThenUpdateSavesAndCancelChangesNothing()
        Execute("INSERT INTO reasontext VALUES (3,1,'Before',4,0)")
        ' action=1 opens reason 3 for editing.
        Dim url = Page & "?action=1&id=3"

        Dim html = GetPage(url)

        Assert.Contains("value=""Before""", html)
        Assert.Contains("value=""4""", html)
        Assert.Contains("<option selected=""selected"" value=""1"">", html)
        Assert.Contains("name=""btnUpdate""", html)

        AssertRedirectedToList(PostBack(url, "btnUpdate", "2", "After", "6"))
        Assert.Equal("2|After|6|0", Row(3))

        ' Cancel posts changed fields, yet the row must keep the values Update saved.
        AssertRedirectedToList(PostBack(url, "btnCancel", "1", "Other", "9"))
        Assert.Equal("2|After|6|0", Row(3))

        ' Editing an id with no row redirects to the list.
        AssertRedirectedToList(Client.GetAsync(Page & "?action=1&id=99").Result)
    End Sub

    <Fact>
    Public Sub Delete_HidesTheReasonAndKeepsItsRow()
        Execute("INSERT INTO reasontext VALUES (5,1,'Drop me',1,0)")

        ' action=2 only marks the row deleted; Row still finds it with Deleted 1.
        AssertRedirectedToList(Client.GetAsync(Page & "?action=2&id=5").Result)

        Assert.Equal("1|Drop me|1|1", Row(5))
        Assert.DoesNotContain("Drop me", GetPage(Page))
    End Sub

    <Fact>
    Public Sub Default_AnswersWithItsForm()
        Assert.Contains("id=""form1""", GetPage(Site & "Default.aspx"))
    End Sub

    <Fact>
    Public Sub Save_CleansTheTextAndOrderingAndListsTheTextEncoded()
        ' The tables start empty, so these two saves become ids 1 and 2. The apostrophe is
        ' dropped, "abc" becomes ordering 1 and "3.7" rounds to 4. The list shows the text
        ' HTML-encoded.
        Dim html = PostBack(Page, "btnSave", "1", "Customer's ""big"" & bad", "abc").Content.ReadAsStringAsync().Result
        PostBack(Page, "btnSave", "1", "Rounded", "3.7")

        Assert.Equal("1|Customers ""big"" & bad|1|0", Row(1))
        Assert.Equal("1|Rounded|4|0", Row(2))
        Assert.Contains("&nbsp;Customers &quot;big&quot; &amp; bad<", html)
    End Sub
End Class
