Imports System.IO
Imports System.Text.RegularExpressions

'
' Base page of the site: settings, table objects and global functions
'
Partial Public Class AspNetMaker9_Travel_System_Centralized
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ' Settings
    Public Const EW_PROJECT_NAME As String = "Travel_System_Centralized"
    ''' <summary>
    ''' Session keys are built on the project name, e.g. the user ID key is
    ''' Travel_System_Centralized_Status_UserID.
    ''' </summary>
    Public Const EW_SESSION_STATUS As String = EW_PROJECT_NAME & "_Status"
    Public Const EW_SESSION_USER_ID As String = EW_SESSION_STATUS & "_UserID"
    Public Const EW_SESSION_USER_LEVEL_ID As String = EW_SESSION_STATUS & "_UserLevel"
    Public Const EW_SESSION_LAST_URL As String = EW_PROJECT_NAME & "_LastUrl"
    ''' <summary>
    ''' Permission bits, combined with Or and tested with And: add and edit together are 5.
    ''' </summary>
    Public Const EW_ALLOW_ADD As Integer = 1
    Public Const EW_ALLOW_EDIT As Integer = 4
    Public Const EW_UPLOAD_DEST_PATH As String = "upload/"
    ''' <summary>
    ''' ew_CheckFileType compares lowercased extensions without the dot against this list.
    ''' </summary>
    Public Const EW_UPLOAD_ALLOWED_FILE_EXT As String = "gif,jpg,jpeg,bmp,png,ico,svg,doc,docx,xls,xlsx,pdf,zip"

    ' Row types
    Public Const EW_ROWTYPE_VIEW As Integer = 1
    Public Const EW_ROWTYPE_ADD As Integer = 2
    ''' <summary>
    ''' The edit page sets this row type before RenderRow.
    ''' </summary>
    Public Const EW_ROWTYPE_EDIT As Integer = 3
    Public Const EW_ROWTYPE_SEARCH As Integer = 4
    Public Const EW_ROWTYPE_AGGREGATEINIT As Integer = 6

    ' Table objects and language, shared by the page objects
    Public SocialNetwork As cSocialNetwork
    Public Users As cUsers
    Public ApplicationServices As cApplicationServices
    Public AgentsDictionary As cAgentsDictionary
    Public ApplicationPhoto As cApplicationPhoto
    Public WebsiteInfoSocialNetwork As cWebsiteInfoSocialNetwork
    Public Language As cLanguage

    ' Work variables of the markups
    Public emptywrk As Boolean
    Public alwrk As ArrayList
    Public odwrk As OrderedDictionary
    Public selwrk As String

    ' Current page object (per request)
    Public Shared Property CurrentPage() As AspNetMakerPage
        Get
            ' Kept in HttpContext.Items, so although the property is Shared each request sees only
            ' its own page object; it is Nothing until a page sets it.
            Return CType(HttpContext.Current.Items("ew_CurrentPage"), AspNetMakerPage)
        End Get
        Set(ByVal v As AspNetMakerPage)
            HttpContext.Current.Items("ew_CurrentPage") = v
        End Set
    End Property

    ' Session value
    Public Shared Property ew_Session(ByVal name As String) As Object
        Get
            Return HttpContext.Current.Session(name)
        End Get
        Set(ByVal v As Object)
            HttpContext.Current.Session(name) = v
        End Set
    End Property

    ' Write to response
    Public Shared Sub ew_Write(ByVal value As Object)
        HttpContext.Current.Response.Write(value)
    End Sub

    ' End response
    Public Shared Sub ew_End()
        HttpContext.Current.Response.End()
    End Sub

    ' No cache headers
    Public Shared Sub ew_Header(ByVal cache As Boolean)
        ' Passing True leaves the response's cache settings unchanged.
        If Not cache Then HttpContext.Current.Response.Cache.SetCacheability(HttpCacheability.NoCache)
    End Sub

    ' QueryString value
    Public Shared Function ew_Get(ByVal name As String) As String
        ' QueryString gives Nothing for a missing name; VB string comparison treats that like an
        ' empty string.
        Return Convert.ToString(HttpContext.Current.Request.QueryString(name))
    End Function

    ' Current page file name
    Public Shared Function ew_CurrentPage() As String
        Return ew_GetPageName(HttpContext.Current.Request.FilePath)
    End Function

    ' Page file name of an URL
    Public Shared Function ew_GetPageName(ByVal url As String) As String
        ' The query string is cut first, then everything up to the last slash, e.g.
        ' /app/edit.aspx?ID=3 gives edit.aspx; a URL without a slash is returned whole.
        Dim sPath As String = url.Split("?"c)(0)
        Return sPath.Substring(sPath.LastIndexOf("/") + 1)
    End Function

    ' Full URL
    Public Shared Function ew_ConvertFullUrl(ByVal url As String) As String
        ' Relative URLs are resolved against the current request URL; an absolute URL comes back
        ' as it is.
        Return New Uri(HttpContext.Current.Request.Url, url).ToString()
    End Function

    Public Shared Function ew_Empty(ByVal value As Object) As Boolean
        ' Nothing and DBNull both convert to an empty string and count as empty; a value of spaces
        ' does not.
        Return Convert.ToString(value) = ""
    End Function

    Public Shared Function ew_NotEmpty(ByVal value As Object) As Boolean
        Return Not ew_Empty(value)
    End Function

    Public Shared Function ew_SameStr(ByVal v1 As Object, ByVal v2 As Object) As Boolean
        ' Both sides are trimmed and compared case-sensitively, e.g. " login" matches login but
        ' Login does not; ew_SameText below ignores case.
        Return Convert.ToString(v1).Trim() = Convert.ToString(v2).Trim()
    End Function

    Public Shared Function ew_SameText(ByVal v1 As Object, ByVal v2 As Object) As Boolean
        Return String.Equals(Convert.ToString(v1).Trim(), Convert.ToString(v2).Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function ew_IsArrayList(ByVal value As Object) As Boolean
        Return TypeOf value Is ArrayList
    End Function

    ' Add message, separated by <br />
    Public Shared Sub ew_AddMessage(ByRef msg As String, ByVal msgtoadd As String)
        ' Empty additions are skipped and the separator goes only between messages, e.g. adding A
        ' then B gives A<br />B.
        If ew_Empty(msgtoadd) Then Return
        If ew_NotEmpty(msg) Then msg &= "<br />"
        msg &= msgtoadd
    End Sub

    Public Shared Function ew_HtmlEncode(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ' Encode for a JavaScript string in double quotes
    Public Shared Function ew_JsEncode2(ByVal value As Object) As String
        ' Backslashes are escaped first so the backslashes added by the later replacements are not
        ' doubled.
        Return Convert.ToString(value).Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Public Shared Function ew_BtnCaption(ByVal caption As String) As String
        Return ew_HtmlEncode(caption)
    End Function

    ' Adjust SQL string value
    Public Shared Function ew_AdjustSql(ByVal value As Object) As String
        ' Trims and doubles single quotes for use inside a quoted SQL literal, e.g. O'Neil becomes
        ' O''Neil.
        Return Convert.ToString(value).Trim().Replace("'", "''")
    End Function

    Public Shared Function ew_CheckInteger(ByVal value As Object) As Boolean
        ' Empty counts as valid; otherwise only an optional sign followed by digits, e.g. -7
        ' passes and 1,000 fails.
        Return ew_Empty(value) OrElse Regex.IsMatch(Convert.ToString(value), "^[+-]?[0-9]+$")
    End Function

    Public Shared Function ew_CurrentDateTime() As DateTime
        Return DateTime.Now
    End Function

    ' Format date time (yyyy/mm/dd hh:mm:ss)
    Public Shared Function ew_FormatDateTime(ByVal value As Object, ByVal fmt As Integer) As Object
        ' Non-dates are returned unchanged; the escaped slashes stay literal instead of becoming
        ' the culture's date separator.
        If Not IsDate(value) Then Return value
        Return CDate(value).ToString("yyyy\/MM\/dd HH:mm:ss")
    End Function

    ' Unformat date time for database
    Public Shared Function ew_UnformatDateTime(ByVal value As Object, ByVal fmt As Integer) As Object
        ' Non-dates are returned unchanged; dates become year-month-day text with a 24-hour clock.
        If Not IsDate(value) Then Return value
        Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ' Upload path, physical or virtual
    Public Shared Function ew_UploadPathEx(ByVal physical As Boolean, ByVal path As String) As String
        ' Physical paths sit under the application root folder, virtual ones under the application
        ' path with a trailing slash, e.g. / plus upload/ gives /upload/.
        If physical Then Return System.IO.Path.Combine(HttpRuntime.AppDomainAppPath, path)
        Return VirtualPathUtility.AppendTrailingSlash(HttpRuntime.AppDomainAppVirtualPath) & path
    End Function

    ' Unique file name in folder
    Public Shared Function ew_UploadFileNameEx(ByVal folder As String, ByVal fileName As String) As String
        Dim sName As String = Path.GetFileNameWithoutExtension(fileName)
        Dim sExt As String = Path.GetExtension(fileName)
        Dim sFile As String = fileName
        Dim i As Integer = 0
        ' Counts up until the name is free, e.g. a.jpg, then a(1).jpg, then a(2).jpg; the folder
        ' is joined by plain concatenation, so it must end with a separator.
        Do While File.Exists(folder & sFile)
            i += 1
            sFile = sName & "(" & i & ")" & sExt
        Loop
        Return sFile
    End Function

    Public Shared Sub ew_DeleteFile(ByVal fileName As String)
        ' Missing files are ignored.
        If File.Exists(fileName) Then File.Delete(fileName)
    End Sub

    ' Check file extension against allowed types
    Public Shared Function ew_CheckFileType(ByVal fileName As String) As Boolean
        ' Empty names pass; otherwise the extension is lowercased without its dot, e.g. Photo.JPG
        ' gives jpg and passes, while a name with no extension fails.
        If ew_Empty(fileName) Then Return True
        Dim sExt As String = Path.GetExtension(fileName).TrimStart("."c).ToLowerInvariant()
        Return sExt <> "" AndAlso Array.IndexOf(EW_UPLOAD_ALLOWED_FILE_EXT.Split(","c), sExt) >= 0
    End Function
End Class
