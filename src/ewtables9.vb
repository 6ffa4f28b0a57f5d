Partial Public Class AspNetMaker9_Travel_System_Centralized

    ' Table SocialNetwork
    Public Class cSocialNetwork
        Inherits cTable
        Public SocialNetworkID, SocialNetworkName, SocialNetworkIcon, UserID_Add, Date_Add, UserID_Edit, Date_Edit As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "SocialNetwork")
            SocialNetworkID = NewField("SocialNetworkID")
            SocialNetworkName = NewField("SocialNetworkName")
            ' Passing True attaches a cUpload, so SocialNetworkIcon is handled as a posted file;
            ' no other field of this table has one.
            SocialNetworkIcon = NewField("SocialNetworkIcon", True)
            UserID_Add = NewField("UserID_Add")
            Date_Add = NewField("Date_Add")
            UserID_Edit = NewField("UserID_Edit")
            Date_Edit = NewField("Date_Edit")
            ' KeyFilter, ViewUrl and Update rely on this assignment, e.g. ViewUrl gives
            ' SocialNetworkview.aspx?SocialNetworkID=<value>.
            KeyField = SocialNetworkID
        End Sub
    End Class

    ' Table Users
    Public Class cUsers
        Inherits cTable
        Public UserID As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "Users")
            ' Users registers a single field that is also its key, so ResetAttrs and
            ' SetupFieldTitles touch only UserID.
            UserID = NewField("UserID")
            KeyField = UserID
        End Sub
    End Class

    ' Table ApplicationServices
    Public Class cApplicationServices
        Inherits cTable
        Public ApplicationServiceID, ApplicationID, ServiceName, ServiceDescription As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "ApplicationServices")
            ApplicationServiceID = NewField("ApplicationServiceID")
            ApplicationID = NewField("ApplicationID")
            ServiceName = NewField("ServiceName")
            ServiceDescription = NewField("ServiceDescription")
            KeyField = ApplicationServiceID
        End Sub
    End Class

    ' Table AgentsDictionary
    Public Class cAgentsDictionary
        Inherits cTable
        Public DictionaryID, AgentID, LanguageID, AgentName As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "AgentsDictionary")
            DictionaryID = NewField("DictionaryID")
            AgentID = NewField("AgentID")
            LanguageID = NewField("LanguageID")
            ' The error text is read once, when the table is built, so APage.Language must already
            ' exist; in this table only LanguageID gets one.
            LanguageID.FldErrMsg = APage.Language.Phrase("IncorrectInteger")
            AgentName = NewField("AgentName")
            KeyField = DictionaryID
        End Sub
    End Class

    ' Table ApplicationPhoto
    Public Class cApplicationPhoto
        Inherits cTable
        Public PhotoID, ApplicationID, Name_AR, Name_EN, Photo, Sort, Show As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "ApplicationPhoto")
            PhotoID = NewField("PhotoID")
            ApplicationID = NewField("ApplicationID")
            Name_AR = NewField("Name_AR")
            Name_EN = NewField("Name_EN")
            ' Photo is the only upload field of ApplicationPhoto; its session key ends in
            ' _ApplicationPhoto_Photo_Upload.
            Photo = NewField("Photo", True)
            Sort = NewField("Sort")
            ' Sort gets the integer error text; Show is given none.
            Sort.FldErrMsg = APage.Language.Phrase("IncorrectInteger")
            Show = NewField("Show")
            KeyField = PhotoID
        End Sub
    End Class

    ' Table WebsiteInfoSocialNetwork
    Public Class cWebsiteInfoSocialNetwork
        Inherits cTable
        Public ID, SocialNetworkID, Link, Sort, Show As cField

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "WebsiteInfoSocialNetwork")
            ID = NewField("ID")
            SocialNetworkID = NewField("SocialNetworkID")
            Link = NewField("Link")
            Sort = NewField("Sort")
            Sort.FldErrMsg = APage.Language.Phrase("IncorrectInteger")
            Show = NewField("Show")
            ' With ID as the key, KeyFilter binds @ID and ViewUrl gives
            ' WebsiteInfoSocialNetworkview.aspx?ID=<value>.
            KeyField = ID
        End Sub
    End Class
End Class
