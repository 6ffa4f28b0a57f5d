''' <summary>
''' Tests the edit page for the website social-network link with ID 1. Row reads that record back as
''' SocialNetworkID, Link, Sort and Show joined with "|". The edit test first inserts a second
''' social network, so the dropdown has another choice to move to.
''' </summary>
<Collection("site")>
Public Class WebsiteInfoSocialNetworkTests
    Private ReadOnly S As Site

    Public Sub New(site As Site)
        S = site
    End Sub

    Private Function Row() As String
        Return S.Scalar("SELECT SocialNetworkID || '|' || Link || '|' || Sort || '|' || Show FROM WebsiteInfoSocialNetwork WHERE ID = 1")
    End Function

    <Fact>
    Public Sub EditIsStored()
        Dim b As New Browser("admin")
        ' Scalar also runs statements that return no value; here it returns "".
        S.Scalar("INSERT INTO SocialNetwork (SocialNetworkName) VALUES ('Second network')")
        Dim page As String = Browser.Text(b.Get("WebsiteInfoSocialNetworkedit.aspx?ID=1"))
        Assert.Contains("Second network", page)
        Assert.Contains("value=""https://example.com/travel""", page)
        ' The new id is assigned by the database, so it is read back rather than assumed.
        Dim sID As String = S.Scalar("SELECT SocialNetworkID FROM SocialNetwork WHERE SocialNetworkName = 'Second network'")
        ' x_Show is left out, so Show is stored as 0, as the row check below expects.
        Assert.Equal("/admin/WebsiteInfoSocialNetworklist.aspx", Browser.Location(b.Post("WebsiteInfoSocialNetworkedit.aspx?", "a_edit", "U", "x_ID", "1", "x_SocialNetworkID", sID, "x_Link", "https://example.com/new", "x_Sort", "4")))
        Assert.Equal(sID & "|https://example.com/new|4|0", Row())
    End Sub

    <Theory>
    <InlineData("", "1", "Please enter required field - Link")>
    <InlineData("https://example.com/x", "x", "Incorrect integer")>
    Public Sub WrongValuesGiveMessageAndSaveNothing(link As String, sort As String, message As String)
        Dim before As String = Row()
        ' Every case sends x_Show "1" and a valid network, so only the link or the sort can cause
        ' the refusal.
        Dim r As HttpResponseMessage = New Browser("admin").Post("WebsiteInfoSocialNetworkedit.aspx?", "a_edit", "U", "x_ID", "1", "x_SocialNetworkID", "1", "x_Link", link, "x_Sort", sort, "x_Show", "1")
        Assert.Contains(message, Browser.Text(r))
        Assert.Equal(before, Row())
    End Sub

    <Fact>
    Public Sub BrowserChecksTheFormBeforePosting()
        Dim page As String = Browser.Text(New Browser("admin").Get("WebsiteInfoSocialNetworkedit.aspx?ID=1"))
        ' An empty link raises the required message and cancels the submit, while a filled one
        ' returns true with no alerts.
        Assert.Equal("Please enter required field - Link=false", Browser.Submit(page, "x_SocialNetworkID: '1', x_Link: '', x_Sort: '1'"))
        Assert.Equal("=true", Browser.Submit(page, "x_SocialNetworkID: '1', x_Link: 'https://example.com/x', x_Sort: '1'"))
    End Sub

    <Fact>
    Public Sub UnknownKeyGoesToList()
        Assert.Equal("/admin/WebsiteInfoSocialNetworklist.aspx", Browser.Location(New Browser("admin").Get("WebsiteInfoSocialNetworkedit.aspx?ID=999")))
    End Sub
End Class
