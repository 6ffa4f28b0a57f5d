''' <summary>
''' Tests the application photo edit page, including a multipart upload and the choice for the
''' existing photo carried in a_Photo. Save posts a fixed edit of PhotoID 1 with the name, sort and
''' photo choice as given. It attaches the bytes 1, 2, 3 whenever a file name is passed. Row reads
''' that record back as one "|"-joined string. Show reads back as 1 when "x_Show", "1" is passed in
''' show and as 0 when it is left out.
''' </summary>
<Collection("site")>
Public Class ApplicationPhotoTests
    Private ReadOnly S As Site

    Public Sub New(site As Site)
        S = site
    End Sub

    Private Function Save(b As Browser, action As String, fileName As String, nameAr As String, sort As String, ParamArray show() As String) As HttpResponseMessage
        Dim fields As New List(Of String) From {"a_edit", "U", "x_PhotoID", "1", "x_ApplicationID", "3", "x_Name_AR", nameAr, "x_Name_EN", "Edited", "x_Sort", sort, "a_Photo", action}
        fields.AddRange(show)
        ' PostFile leaves out the file part when fileName is Nothing, so the three bytes matter
        ' only for a new upload.
        Return b.PostFile("ApplicationPhotoedit.aspx", "x_Photo", fileName, {1, 2, 3}, fields.ToArray())
    End Function

    Private Function Row() As String
        Return S.Scalar("SELECT ApplicationID || '|' || Name_AR || '|' || Photo || '|' || Sort || '|' || Show FROM ApplicationPhoto WHERE PhotoID = 1")
    End Function

    <Fact>
    Public Sub EditWithNewPhotoThenKeep()
        Dim b As New Browser("admin")
        Dim page As String = Browser.Text(b.Get("ApplicationPhotoedit.aspx?PhotoID=1"))
        Assert.Contains("Hotels", page)
        Assert.Contains("value=""1"" checked=""checked"">Keep", page)
        ' A fresh GUID name keeps this upload apart from any other file in the upload folder; the
        ' file is deleted at the end.
        Dim sFile As String = "photo-" & Guid.NewGuid().ToString("N") & ".png"
        ' With a_Photo "3" and a file, the stored Photo becomes the new name; "1" is the Keep
        ' option the page shows checked.
        Assert.Equal("/admin/ApplicationPhotolist.aspx", Browser.Location(Save(b, "3", sFile, "New", "5", "x_Show", "1")))
        Assert.Equal("3|New|" & sFile & "|5|1", Row())
        ' The uploaded bytes must land unchanged in src/upload under the same name.
        Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(Site.UploadPath(sFile)))
        Assert.Equal("/admin/ApplicationPhotolist.aspx", Browser.Location(Save(b, "1", Nothing, "Kept", "6")))
        ' Keep leaves Photo as it was, while leaving out x_Show stores 0.
        Assert.Equal("3|Kept|" & sFile & "|6|0", Row())
        File.Delete(Site.UploadPath(sFile))
    End Sub

    ''' <summary>
    ''' The third case uses a non-ASCII digit, so the server's integer check must refuse digits
    ''' outside 0-9 as well.
    ''' </summary>
    <Theory>
    <InlineData("", "1", "Please enter required field - Name (Arabic)")>
    <InlineData("Name", "x", "Incorrect integer")>
    <InlineData("Name", "٣", "Incorrect integer")>
    Public Sub WrongValuesGiveMessageAndSaveNothing(nameAr As String, sort As String, message As String)
        Dim before As String = Row()
        ' Every case posts Keep with no file, so only the name or the sort can cause the refusal.
        Dim r As HttpResponseMessage = Save(New Browser("admin"), "1", Nothing, nameAr, sort)
        Assert.Contains(message, Browser.Text(r))
        Assert.Equal(before, Row())
    End Sub

    <Fact>
    Public Sub BrowserChecksTheFormBeforePosting()
        Dim page As String = Browser.Text(New Browser("admin").Get("ApplicationPhotoedit.aspx?PhotoID=1"))
        ' a_Photo is given as a one-item radio list with its item checked, which the jQuery stub's
        ' filter keeps; x_Photo is empty because Keep needs no file.
        Dim sKeep As String = "a_Photo: {length: 1, 0: {type: 'radio', checked: true}}, x_Photo: '', x_ApplicationID: '3', x_Name_EN: ''"
        Assert.Equal("Please enter required field - Name (Arabic)=false", Browser.Submit(page, sKeep & ", x_Name_AR: '', x_Sort: '1'"))
        Assert.Equal("=true", Browser.Submit(page, sKeep & ", x_Name_AR: 'Name', x_Sort: '1'"))
    End Sub

    <Fact>
    Public Sub UnknownKeyGoesToList()
        Assert.Equal("/admin/ApplicationPhotolist.aspx", Browser.Location(New Browser("admin").Get("ApplicationPhotoedit.aspx?PhotoID=999")))
    End Sub
End Class
