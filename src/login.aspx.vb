Imports System.Web.Security

Partial Public Class login
    Inherits AspNetMaker9_Travel_System_Centralized

    Public login_page As clogin

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The page object is created and made CurrentPage before ew_Header and Page_Main run.
        login_page = New clogin(Me)
        CurrentPage = login_page
        ew_Header(False)
        login_page.Page_Main()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The Nothing check covers a failure before the object was made. Dispose runs
        ' Page_Terminate(""), which closes the connection without redirecting.
        If login_page IsNot Nothing Then login_page.Dispose()
    End Sub

    '
    ' Page class
    '
    Public Class clogin
        Inherits AspNetMakerPage
        Implements IDisposable

        Public sUsername As String = ""

        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "login"
            m_PageObjName = "login_page"
            m_PageObjTypeName = "clogin"
            ' Language and Conn are made only if still Nothing, while Security and ObjForm are
            ' always new for this page.
            If Language Is Nothing Then Language = New cLanguage(Me)
            If Conn Is Nothing Then Conn = New cConnection()
            Security = New cAdvancedSecurity(Me)
            ObjForm = New cFormObj()
        End Sub

        ' Check the posted login, keep it in a cookie if asked, then back to the last URL
        Public Sub Page_Main()
            ' A GET only shows the form: no message is set and no cookie is touched.
            If HttpContext.Current.Request.HttpMethod <> "POST" Then Return
            ' The user name is trimmed, but the password is used exactly as posted.
            sUsername = Convert.ToString(ObjForm.GetValue("username")).Trim()
            Dim sPassword As String = Convert.ToString(ObjForm.GetValue("password"))
            ' Checks run in order and only the first failure sets FailureMessage, so an empty
            ' password is reported before the credentials are checked.
            If sUsername = "" Then
                FailureMessage = Language.Phrase("EnterUid")
            ElseIf sPassword = "" Then
                FailureMessage = Language.Phrase("EnterPwd")
            ElseIf Not Security.ValidateUser(sUsername, sPassword, False) Then
                FailureMessage = Language.Phrase("InvalidUidPwd")
            Else
                Dim cookie As New HttpCookie(EW_PROJECT_NAME)
                If ew_NotEmpty(ObjForm.GetValue("rememberme")) Then
                    ' 525600 minutes is 365 days, which matches the cookie's expiry; the ticket is
                    ' marked persistent.
                    cookie.Value = FormsAuthentication.Encrypt(New FormsAuthenticationTicket(sUsername, True, 525600))
                    cookie.Expires = DateTime.Now.AddDays(365)
                Else
                    ' Without "remember me" the cookie is still sent, but already expired, so the
                    ' browser drops any earlier one.
                    cookie.Expires = DateTime.Now.AddDays(-1)
                End If
                HttpContext.Current.Response.Cookies.Add(cookie)
                Dim sUrl As String = Convert.ToString(ew_Session(EW_SESSION_LAST_URL))
                ' Page_Terminate closes the connection before redirecting to the stored URL or to
                ' SocialNetworkadd.aspx.
                Page_Terminate(If(sUrl <> "", sUrl, "SocialNetworkadd.aspx"))
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Page_Terminate("")
        End Sub

        Public Sub Page_Terminate(ByVal url As String)
            Conn.Dispose()
            If ew_NotEmpty(url) Then
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub
    End Class
End Class
