''' <summary>
''' Exercises the agents dictionary add and edit pages of the running site through a logged-in
''' Browser. It checks both the server's answers and the rows that the shared Site fixture reads
''' back from the database. A success is a 302 to the list page, and a refusal is a 200 page with
''' messages. Client-side checks are tested apart, by running the page's own onsubmit script through
''' Browser.Submit. All classes in the "site" collection share one database, so the edit of
''' DictionaryID 1 stays visible to later tests.
''' </summary>
<Collection("site")>
Public Class AgentsDictionaryTests
    Private ReadOnly S As Site

    Public Sub New(site As Site)
        S = site
    End Sub

    <Fact>
    Public Sub AddIsStored()
        Dim b As New Browser("admin")
        Dim page As String = Browser.Text(b.Get("AgentsDictionaryadd.aspx"))
        Assert.Contains("Language ID", page)
        Assert.Contains("ew_CheckInteger(elm.value)", page)
        ' Browser.Location asserts a 302 before it returns the Location header, so a refused add
        ' fails here rather than at the database check.
        Assert.Equal("/admin/AgentsDictionarylist.aspx", Browser.Location(b.Post("AgentsDictionaryadd.aspx", "t", "AgentsDictionary", "a_add", "A", "x_AgentID", "7", "x_LanguageID", "2", "x_AgentName", "Added agent")))
        ' SQLite's || operator joins both ids so that one Scalar call checks them; a row stored
        ' with AgentID 7 and LanguageID 2 reads back as "7|2".
        Assert.Equal("7|2", S.Scalar("SELECT AgentID || '|' || LanguageID FROM AgentsDictionary WHERE AgentName = 'Added agent'"))
    End Sub

    <Fact>
    Public Sub EditIsStored()
        Dim b As New Browser("admin")
        Dim page As String = Browser.Text(b.Get("AgentsDictionaryedit.aspx?DictionaryID=1"))
        ' The edit form must be prefilled with the stored values of record 1 before anything is
        ' posted.
        Assert.Contains("name=""x_AgentID"" id=""x_AgentID"" value=""1""", page)
        Assert.Contains("name=""x_DictionaryID"" id=""x_DictionaryID"" value=""1""", page)
        Assert.Equal("/admin/AgentsDictionarylist.aspx", Browser.Location(b.Post("AgentsDictionaryedit.aspx", "t", "AgentsDictionary", "a_edit", "U", "x_DictionaryID", "1", "x_AgentID", "1", "x_LanguageID", "3", "x_AgentName", "Edited agent")))
        Assert.Equal("1|3|Edited agent", S.Scalar("SELECT AgentID || '|' || LanguageID || '|' || AgentName FROM AgentsDictionary WHERE DictionaryID = 1"))
    End Sub

    <Theory>
    <InlineData("AgentsDictionaryadd.aspx", "a_add", "A")>
    <InlineData("AgentsDictionaryedit.aspx", "a_edit", "U")>
    Public Sub WrongValuesGiveMessagesAndSaveNothing(url As String, action As String, code As String)
        ' The group_concat of all names is a snapshot of the whole table, so any row added or
        ' changed by the refused post would alter it.
        Dim before As String = S.Scalar("SELECT group_concat(AgentName) FROM AgentsDictionary")
        ' "two" in an integer field and an empty required name raise both server messages at once.
        Dim r As HttpResponseMessage = New Browser("admin").Post(url, action, code, "x_DictionaryID", "1", "x_AgentID", "1", "x_LanguageID", "two", "x_AgentName", "")
        Assert.Equal(HttpStatusCode.OK, r.StatusCode)
        Assert.Contains("Incorrect integer<br />Please enter required field - Agent Name", Browser.Text(r))
        Assert.Equal(before, S.Scalar("SELECT group_concat(AgentName) FROM AgentsDictionary"))
    End Sub

    <Theory>
    <InlineData("AgentsDictionaryadd.aspx")>
    <InlineData("AgentsDictionaryedit.aspx?DictionaryID=1")>
    Public Sub BrowserChecksTheFormBeforePosting(url As String)
        Dim page As String = Browser.Text(New Browser("admin").Get(url))
        ' Submit prints the alerts joined by "|", then "=", then the onsubmit result; "Incorrect
        ' integer=false" means one alert and a cancelled submit.
        Assert.Equal("Incorrect integer=false", Browser.Submit(page, "x_AgentID: '1', x_LanguageID: 'two', x_AgentName: 'Agent'"))
        Assert.Equal("=true", Browser.Submit(page, "x_AgentID: '1', x_LanguageID: '2', x_AgentName: 'Agent'"))
    End Sub

    <Fact>
    Public Sub UnknownKeyGoesToList()
        ' A missing key redirects to the list instead of showing an empty form.
        Assert.Equal("/admin/AgentsDictionarylist.aspx", Browser.Location(New Browser("admin").Get("AgentsDictionaryedit.aspx?DictionaryID=999")))
    End Sub
End Class
