''' <summary>
''' Tests adding social networks with an uploaded icon, the refusals for a bad name or file, copying
''' a record into the add form, and the rights check. Add posts a new record under the given name
''' with the file as the icon part and a_SocialNetworkIcon "3". Count reads how many rows carry a
''' name. Uploads use fresh GUID names and are deleted afterwards.
''' </summary>
<Collection("site")>
Public Class SocialNetworkTests
    Private ReadOnly S As Site
    ''' <summary>
    ''' Twelve bytes are sent as the icon and compared byte for byte with the stored file.
    ''' </summary>
    Private Shared ReadOnly Png() As Byte = {&H89, &H50, &H4E, &H47, &HD, &HA, &H1A, &HA, 0, 0, 0, 0}

    Public Sub New(site As Site)
        S = site
    End Sub

    Private Function Add(b As Browser, name As String, fileName As String, data() As Byte) As HttpResponseMessage
        Return b.PostFile("SocialNetworkadd.aspx", "x_SocialNetworkIcon", fileName, data, "t", "SocialNetwork", "a_add", "A", "x_SocialNetworkName", name, "a_SocialNetworkIcon", "3")
    End Function

    Private Function Count(name As String) As String
        ' The name is pasted into the SQL text, so it must not contain a single quote.
        Return S.Scalar("SELECT COUNT(*) FROM SocialNetwork WHERE SocialNetworkName = '" & name & "'")
    End Function

    <Fact>
    Public Sub AddWithIconStoresRowAndFile()
        Dim b As New Browser("admin")
        Dim page As String = Browser.Text(b.Get("SocialNetworkadd.aspx"))
        Assert.Contains("name=""x_SocialNetworkName""", page)
        Assert.Contains("type=""file"" name=""x_SocialNetworkIcon""", page)
        Dim sFile As String = "icon-" & Guid.NewGuid().ToString("N") & ".png"
        Assert.Equal("/admin/SocialNetworklist.aspx", Browser.Location(Add(b, "Added network", sFile, Png)))
        Assert.Equal(sFile, S.Scalar("SELECT SocialNetworkIcon FROM SocialNetwork WHERE SocialNetworkName = 'Added network'"))
        ' The add must stamp the user id 1 that the admin login carries, and today's date.
        Assert.Equal("1", S.Scalar("SELECT UserID_Add FROM SocialNetwork WHERE SocialNetworkName = 'Added network'"))
        ' Only the yyyy-MM-dd prefix of the local date is compared, so the time part may be
        ' anything.
        Assert.StartsWith(DateTime.Now.ToString("yyyy-MM-dd"), S.Scalar("SELECT Date_Add FROM SocialNetwork WHERE SocialNetworkName = 'Added network'"))
        Assert.Equal(Png, File.ReadAllBytes(Site.UploadPath(sFile)))
        File.Delete(Site.UploadPath(sFile))
    End Sub

    ''' <summary>
    ''' size is the byte count sent: 2000001 is one byte over the stated 2000000 limit, and 12
    ''' matches the Png length.
    ''' </summary>
    <Theory>
    <InlineData("", "a.png", 12, "Please enter required field - Social Network Name")>
    <InlineData("No icon", Nothing, 0, "Please enter required field - Social Network Icon")>
    <InlineData("Wrong type", "a.exe", 12, "File type is not allowed.")>
    <InlineData("Too large", "a.png", 2000001, "Max. file size (2000000 bytes) exceeded.")>
    <InlineData("Long file name", "nnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnnn.png", 12, "too long")>
    Public Sub RefusedAddGivesMessageAndStoresNothing(name As String, fileName As String, size As Integer, message As String)
        ' New Byte(size - 1) {} gives exactly size zero bytes; size 0 gives an empty array, unused
        ' because a Nothing fileName sends no file part.
        Dim r As HttpResponseMessage = Add(New Browser("admin"), name, fileName, New Byte(size - 1) {})
        Assert.Equal(HttpStatusCode.OK, r.StatusCode)
        Assert.Contains(message, Browser.Text(r))
        ' "0" means no row with that name was stored; for the empty name this counts rows whose
        ' name is empty.
        Assert.Equal("0", Count(name))
        ' A refused file must not have been written to the upload folder.
        Assert.False(fileName IsNot Nothing AndAlso File.Exists(Site.UploadPath(fileName)))
    End Sub

    <Fact>
    Public Sub CopyOpensRecordAndUnknownGoesToList()
        Dim b As New Browser("admin")
        Dim page As String = Browser.Text(b.Get("SocialNetworkadd.aspx?SocialNetworkID=1"))
        Assert.Contains("value=""Network""", page)
        ' The copied form preselects option 1 for the source record's existing icon.
        Assert.Contains("name=""a_SocialNetworkIcon"" id=""a_SocialNetworkIcon"" value=""1"" checked=""checked""", page)
        ' With option 1 and no file part, the new row takes over the source icon name; "x" is
        ' never sent, since fileName is Nothing.
        Assert.Equal("/admin/SocialNetworklist.aspx", Browser.Location(b.PostFile("SocialNetworkadd.aspx", "x", Nothing, Nothing, "a_add", "A", "x_SocialNetworkName", "Copied network", "a_SocialNetworkIcon", "1")))
        Assert.Equal("network.png", S.Scalar("SELECT SocialNetworkIcon FROM SocialNetwork WHERE SocialNetworkName = 'Copied network'"))
        ' A missing source key redirects to the list.
        Assert.Equal("/admin/SocialNetworklist.aspx", Browser.Location(b.Get("SocialNetworkadd.aspx?SocialNetworkID=999")))
    End Sub

    <Fact>
    Public Sub BrowserChecksTheFormBeforePosting()
        Dim page As String = Browser.Text(New Browser("admin").Get("SocialNetworkadd.aspx"))
        ' The hidden input passes the stub's filter, so val reads "3"; an empty
        ' x_SocialNetworkIcon then raises the required message.
        Dim sIcon As String = "a_SocialNetworkIcon: {tagName: 'INPUT', type: 'hidden', value: '3'}, x_SocialNetworkName: 'Name'"
        Assert.Equal("Please enter required field - Social Network Icon=false", Browser.Submit(page, sIcon & ", x_SocialNetworkIcon: ''"))
        Assert.Equal("=true", Browser.Submit(page, sIcon & ", x_SocialNetworkIcon: 'a.png'"))
    End Sub

    <Fact>
    Public Sub UserWithoutAddRightGoesToList()
        ' guest lacks the add right, so it is sent to the list.
        Assert.Equal("/admin/SocialNetworklist.aspx", Browser.Location(New Browser("guest").Get("SocialNetworkadd.aspx")))
    End Sub
End Class
