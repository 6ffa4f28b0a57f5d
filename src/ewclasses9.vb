Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Xml

Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Page object base
    '
    Public Class AspNetMakerPage
        ''' <summary>
        ''' The ASP.NET page this object serves; Language, table objects and the Page_Loading and
        ''' Page_Unloaded hooks are reached through it.
        ''' </summary>
        Public m_ParentPage As AspNetMaker9_Travel_System_Centralized
        Public m_Page As AspNetMakerPage
        Public m_PageID As String
        Public m_PageObjName As String
        Public m_PageObjTypeName As String
        Public m_TableName As String
        Public m_Table As cTable
        Public CurrentTable As cTable
        ''' <summary>
        ''' Connection owned by this page object; the edit page creates it in its constructor and
        ''' disposes it in Page_Terminate.
        ''' </summary>
        Public Conn As cConnection
        Public Security As cAdvancedSecurity
        Public ObjForm As cFormObj
        ''' <summary>
        ''' Validation messages of the current form, joined with &lt;br /&gt; by ew_AddMessage.
        ''' </summary>
        Public gsFormError As String = ""

        Public ReadOnly Property ParentPage() As AspNetMaker9_Travel_System_Centralized
            Get
                Return m_ParentPage
            End Get
        End Property

        Public ReadOnly Property TableName() As String
            Get
                Return m_TableName
            End Get
        End Property

        Public Property Language() As cLanguage
            Get
                ' Language is stored on the parent page, so every page object of the request
                ' shares one instance.
                Return m_ParentPage.Language
            End Get
            Set(ByVal v As cLanguage)
                m_ParentPage.Language = v
            End Set
        End Property

        Public Function CurrentUserID() As Object
            Return Security.CurrentUserID
        End Function

        ' Messages, kept in session until shown
        Public Property Message() As String
            Get
                ' Messages sit in session under project-prefixed keys, so they survive the
                ' redirect after a save and appear on the next page that calls ShowMessage.
                Return Convert.ToString(ew_Session(EW_PROJECT_NAME & "_Message"))
            End Get
            Set(ByVal v As String)
                ' Setting appends rather than replaces, e.g. setting A then B leaves A<br />B;
                ' setting an empty string changes nothing.
                AddMessage("_Message", v)
            End Set
        End Property

        Public Property FailureMessage() As String
            Get
                Return Convert.ToString(ew_Session(EW_PROJECT_NAME & "_Failure_Message"))
            End Get
            Set(ByVal v As String)
                AddMessage("_Failure_Message", v)
            End Set
        End Property

        Public Property SuccessMessage() As String
            Get
                Return Convert.ToString(ew_Session(EW_PROJECT_NAME & "_Success_Message"))
            End Get
            Set(ByVal v As String)
                AddMessage("_Success_Message", v)
            End Set
        End Property

        Private Sub AddMessage(ByVal key As String, ByVal v As String)
            ' Read, append and write back, because ew_AddMessage works on a ByRef string while the
            ' session holds objects.
            Dim sMessage As String = Convert.ToString(ew_Session(EW_PROJECT_NAME & key))
            ew_AddMessage(sMessage, v)
            ew_Session(EW_PROJECT_NAME & key) = sMessage
        End Sub

        Public Sub ShowMessage()
            ' Writes the plain, success and failure messages in that order, each with its own CSS
            ' class.
            WriteMessage("_Message", "ewMessage")
            WriteMessage("_Success_Message", "ewSuccessMessage")
            WriteMessage("_Failure_Message", "ewErrorMessage")
        End Sub

        Private Sub WriteMessage(ByVal key As String, ByVal cls As String)
            Dim sMessage As String = Convert.ToString(ew_Session(EW_PROJECT_NAME & key))
            ' Nothing is written for an empty message; a written message is cleared so it is shown
            ' once, and its text goes out as it is, so it may hold markup such as <br />.
            If ew_Empty(sMessage) Then Return
            ew_Write("<p class=""" & cls & """>" & sMessage & "</p>")
            ew_Session(EW_PROJECT_NAME & key) = ""
        End Sub
    End Class

    '
    ' Connection
    '
    Public Class cConnection
        Implements IDisposable

        ''' <summary>
        ''' Main connection, opened in the constructor from the ConnectionString entry of the
        ''' configuration file.
        ''' </summary>
        Public Conn As SqlConnection
        ''' <summary>
        ''' Named parameters shared by every command built here; entries stay after use, so a later
        ''' query that names the same parameter gets the same value.
        ''' </summary>
        Public Params As New Dictionary(Of String, Object)
        Public LastInsertId As Object
        Private TempDataReader As SqlDataReader

        Public Sub New()
            Conn = OpenConnection()
        End Sub

        Private Function OpenConnection() As SqlConnection
            Dim c As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString)
            c.Open()
            Return c
        End Function

        ' Command, with the parameters in Params that the SQL names
        Public Function GetCommand(ByVal sql As String, Optional ByVal c As SqlConnection = Nothing) As SqlCommand
            ' Uses the main connection unless another is given.
            Dim cmd As New SqlCommand(sql, If(c, Conn))
            For Each p As KeyValuePair(Of String, Object) In Params
                ' A parameter is added only when its name occurs in the SQL followed by a word
                ' boundary, e.g. @UserName is not added for SQL that only has @UserNameX; a
                ' Nothing value is sent as DBNull.
                If Regex.IsMatch(sql, Regex.Escape(p.Key) & "\b") Then cmd.Parameters.AddWithValue(p.Key, If(p.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function Execute(ByVal sql As String) As Integer
            Return GetCommand(sql).ExecuteNonQuery()
        End Function

        Public Function GetDataReader(ByVal sql As String) As SqlDataReader
            ' Runs on the main connection; unless the connection string enables multiple active
            ' result sets, the caller must close this reader before the next command there.
            Return GetCommand(sql).ExecuteReader()
        End Function

        ' Temp reader on its own connection, so that it blocks no other command
        Public Function GetTempDataReader(ByVal sql As String) As SqlDataReader
            ' Only one temp reader exists at a time: the previous one is closed first, and the new
            ' one gets its own freshly opened connection, which CloseConnection closes together
            ' with the reader.
            CloseTempDataReader()
            TempDataReader = GetCommand(sql, OpenConnection()).ExecuteReader(CommandBehavior.CloseConnection)
            Return TempDataReader
        End Function

        Public Sub CloseTempDataReader()
            If TempDataReader IsNot Nothing Then TempDataReader.Close()
            TempDataReader = Nothing
        End Sub

        ' Current row as OrderedDictionary in column order
        Public Function GetRow(ByVal dr As SqlDataReader) As OrderedDictionary
            ' A Nothing reader gives Nothing; otherwise columns are keyed by name in reader order
            ' with DBNull values kept, and a repeated column name keeps the later value.
            If dr Is Nothing Then Return Nothing
            Dim row As New OrderedDictionary
            For i As Integer = 0 To dr.FieldCount - 1
                row(dr.GetName(i)) = dr(i)
            Next
            Return row
        End Function

        Public Function GetRows(ByVal sql As String) As ArrayList
            ' Reads all rows into memory and closes the reader before returning; no rows give an
            ' empty list.
            Dim rows As New ArrayList
            Using dr As SqlDataReader = GetDataReader(sql)
                Do While dr.Read()
                    rows.Add(GetRow(dr))
                Loop
            End Using
            Return rows
        End Function

        Public Function GetLastInsertId() As Object
            Return LastInsertId
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Closes any open temp reader and its connection before the main one.
            CloseTempDataReader()
            Conn.Close()
        End Sub
    End Class

    '
    ' Form object
    '
    Public Class cFormObj
        Public Index As Integer

        Public Function GetValue(ByVal name As String) As String
            ' Gives Nothing when the field was not posted, which lets HasValue tell a missing
            ' field from an empty one.
            Return HttpContext.Current.Request.Form(name)
        End Function

        Public Function HasValue(ByVal name As String) As Boolean
            Return GetValue(name) IsNot Nothing
        End Function
    End Class

    '
    ' Language phrases (App_Data/english.xml)
    '
    Public Class cLanguage
        ''' <summary>
        ''' Phrase table shared by all requests of the application; the first constructor call loads
        ''' it from the XML file and later ones reuse it.
        ''' </summary>
        Private Shared Phrases As Dictionary(Of String, String)

        Public Sub New(ByVal APage As AspNetMakerPage)
            ' Already loaded, so later constructions skip the file.
            If Phrases IsNot Nothing Then Return
            Dim dict As New Dictionary(Of String, String)
            Dim doc As New XmlDocument
            doc.Load(HttpContext.Current.Server.MapPath("~/App_Data/english.xml"))
            For Each node As XmlElement In doc.SelectNodes("//phrase")
                Dim sKey As String = node.GetAttribute("id")
                Dim parent As XmlElement = CType(node.ParentNode, XmlElement)
                ' Each ancestor with an id adds a path segment in front, stopping at the first
                ' without one, e.g. phrase z under field y under table x is stored as x/y/z; keys
                ' are lowercased and a repeated key keeps the last value.
                Do While parent.HasAttribute("id")
                    sKey = parent.GetAttribute("id") & "/" & sKey
                    parent = CType(parent.ParentNode, XmlElement)
                Loop
                dict(sKey.ToLowerInvariant()) = node.GetAttribute("value")
            Next
            ' The dictionary is filled completely before it is published to the shared field.
            Phrases = dict
        End Sub

        Public Function Phrase(ByVal id As String) As String
            Dim s As String = Nothing
            ' The id is lowercased too, so lookups ignore case; an unknown id gives Nothing.
            Phrases.TryGetValue(id.ToLowerInvariant(), s)
            Return s
        End Function

        Public Function TablePhrase(ByVal tblVar As String, ByVal id As String) As String
            ' Builds the same slash path the loader stores for table and field phrases.
            Return Phrase(tblVar & "/" & id)
        End Function

        Public Function FieldPhrase(ByVal tblVar As String, ByVal fldVar As String, ByVal id As String) As String
            Return Phrase(tblVar & "/" & fldVar & "/" & id)
        End Function
    End Class

    '
    ' Advanced security
    '
    Public Class cAdvancedSecurity
        Private Page As AspNetMakerPage
        Public CurrentUserLevel As Integer
        Public CurrentUserID As Object

        Public Sub New(ByVal APage As AspNetMakerPage)
            ' Queries go through the page's connection and its parameter dictionary.
            Page = APage
        End Sub

        Public Function IsLoggedIn() As Boolean
            ' Logged in means the session status key holds login after trimming.
            Return ew_SameStr(ew_Session(EW_SESSION_STATUS), "login")
        End Function

        ' Check user name (and password unless auto login), then log in
        Public Function ValidateUser(ByVal usr As String, ByVal pwd As String, ByVal autologin As Boolean) As Boolean
            Page.Conn.Params("@UserName") = usr
            Try
                Dim dr As SqlDataReader = Page.Conn.GetTempDataReader("SELECT [UserID], [Password], [UserLevel] FROM [dbo].[Users] WHERE [UserName] = @UserName")
                ' Fails when no user row exists or, outside auto login, when the stored password
                ' differs; auto login skips the password comparison.
                If Not dr.Read() OrElse Not (autologin OrElse Convert.ToString(dr("Password")) = pwd) Then Return False
                ' On success the status, user ID and user level go to session, where IsLoggedIn,
                ' LoadUserID and LoadCurrentUserLevel read them.
                ew_Session(EW_SESSION_STATUS) = "login"
                ew_Session(EW_SESSION_USER_ID) = dr("UserID")
                ew_Session(EW_SESSION_USER_LEVEL_ID) = dr("UserLevel")
                Return True
            Finally
                ' The temp reader and its connection are closed on every path; exceptions from the
                ' query still reach the caller.
                Page.Conn.CloseTempDataReader()
            End Try
        End Function

        ' Log in from the remember-me cookie
        Public Sub AutoLogin()
            ' The cookie is named after the project and holds an encrypted forms authentication
            ' ticket whose name is used as the user name.
            Dim cookie As HttpCookie = HttpContext.Current.Request.Cookies(EW_PROJECT_NAME)
            If cookie Is Nothing OrElse cookie.Value = "" Then Return
            Try
                Dim ticket As System.Web.Security.FormsAuthenticationTicket = System.Web.Security.FormsAuthentication.Decrypt(cookie.Value)
                ' Only an unexpired ticket logs in; any decrypt or login exception is ignored, so
                ' the user stays logged out.
                If ticket IsNot Nothing AndAlso Not ticket.Expired Then ValidateUser(ticket.Name, "", True)
            Catch
            End Try
        End Sub

        Public Sub SaveLastUrl()
            ' RawUrl keeps both the path and the query string.
            ew_Session(EW_SESSION_LAST_URL) = HttpContext.Current.Request.RawUrl
        End Sub

        ' Rights of the user level on the table
        Public Sub LoadCurrentUserLevel(ByVal table As String)
            ' Starts from no rights, so a logged-out user or a missing permission row ends at 0.
            CurrentUserLevel = 0
            If Not IsLoggedIn() Then Return
            ' User level -1 gets add and edit (5) without a lookup.
            If ew_SameStr(ew_Session(EW_SESSION_USER_LEVEL_ID), "-1") Then
                CurrentUserLevel = EW_ALLOW_ADD Or EW_ALLOW_EDIT
                Return
            End If
            Page.Conn.Params("@UserLevelID") = ew_Session(EW_SESSION_USER_LEVEL_ID)
            Page.Conn.Params("@TableName") = table
            ' ExecuteScalar gives Nothing when no row matches; that and any non-numeric value
            ' leave the level at 0.
            Dim perm As Object = Page.Conn.GetCommand("SELECT [Permission] FROM [dbo].[UserLevelPermissions] WHERE [UserLevelID] = @UserLevelID AND [TableName] = @TableName").ExecuteScalar()
            If IsNumeric(perm) Then CurrentUserLevel = CInt(perm)
        End Sub

        Public ReadOnly Property CanAdd() As Boolean
            Get
                ' Bit test, e.g. level 5 allows both add and edit, level 4 edit only.
                Return (CurrentUserLevel And EW_ALLOW_ADD) = EW_ALLOW_ADD
            End Get
        End Property

        Public ReadOnly Property CanEdit() As Boolean
            Get
                Return (CurrentUserLevel And EW_ALLOW_EDIT) = EW_ALLOW_EDIT
            End Get
        End Property

        Public Sub LoadUserID()
            ' Copies the session user ID written by ValidateUser; it is Nothing while no user has
            ' logged in.
            CurrentUserID = ew_Session(EW_SESSION_USER_ID)
        End Sub

        ' Table Permission Loading event
        Public Sub TablePermission_Loading()
        End Sub

        ' Table Permission Loaded event
        Public Sub TablePermission_Loaded()
        End Sub

        ' User ID Loading event
        Public Sub UserID_Loading()
        End Sub

        ' User ID Loaded event
        Public Sub UserID_Loaded()
        End Sub
    End Class
End Class
