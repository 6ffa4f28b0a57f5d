CREATE TABLE [Users] ([UserID] INTEGER PRIMARY KEY AUTOINCREMENT, [UserName] NVARCHAR(50) COLLATE NOCASE NOT NULL UNIQUE, [Password] NVARCHAR(50) NOT NULL, [FullName] NVARCHAR(100), [UserLevel] INTEGER NOT NULL);
CREATE TABLE [UserLevelPermissions] ([UserLevelID] INTEGER NOT NULL, [TableName] NVARCHAR(100) NOT NULL, [Permission] INTEGER NOT NULL, PRIMARY KEY ([UserLevelID], [TableName]));
CREATE TABLE [Application] ([ApplicationID] INTEGER PRIMARY KEY AUTOINCREMENT, [ApplicationName] NVARCHAR(200) NOT NULL);
CREATE TABLE [ApplicationServices] ([ApplicationServiceID] INTEGER PRIMARY KEY AUTOINCREMENT, [ApplicationID] INTEGER NOT NULL REFERENCES [Application], [ServiceName] NVARCHAR(500) NOT NULL, [ServiceDescription] NVARCHAR(4000));
CREATE TABLE [SocialNetwork] ([SocialNetworkID] INTEGER PRIMARY KEY AUTOINCREMENT, [SocialNetworkName] NVARCHAR(500) NOT NULL, [SocialNetworkIcon] NVARCHAR(500), [UserID_Add] INTEGER, [Date_Add] DATETIME, [UserID_Edit] INTEGER, [Date_Edit] DATETIME);
CREATE TABLE [AgentsDictionary] ([DictionaryID] INTEGER PRIMARY KEY AUTOINCREMENT, [AgentID] INTEGER, [LanguageID] INTEGER NOT NULL, [AgentName] NVARCHAR(4000) NOT NULL);
CREATE TABLE [ApplicationPhoto] ([PhotoID] INTEGER PRIMARY KEY AUTOINCREMENT, [ApplicationID] INTEGER NOT NULL REFERENCES [Application], [Name_AR] NVARCHAR(200) NOT NULL, [Name_EN] NVARCHAR(200), [Photo] NVARCHAR(500) NOT NULL, [Sort] INTEGER, [Show] INTEGER NOT NULL DEFAULT 0);
CREATE TABLE [WebsiteInfoSocialNetwork] ([ID] INTEGER PRIMARY KEY AUTOINCREMENT, [SocialNetworkID] INTEGER NOT NULL REFERENCES [SocialNetwork], [Link] NVARCHAR(500) NOT NULL, [Sort] INTEGER, [Show] INTEGER NOT NULL DEFAULT 0);

INSERT INTO [Users] ([UserName], [Password], [FullName], [UserLevel]) VALUES ('admin', 'admin', 'Administrator', -1);
INSERT INTO [Users] ([UserName], [Password], [FullName], [UserLevel]) VALUES ('guest', 'guest', 'Guest', 1);
INSERT INTO [UserLevelPermissions] ([UserLevelID], [TableName], [Permission]) VALUES (1, 'SocialNetwork', 8), (1, 'AgentsDictionary', 8), (1, 'ApplicationServices', 8), (1, 'ApplicationPhoto', 8), (1, 'WebsiteInfoSocialNetwork', 8);
INSERT INTO [Application] ([ApplicationName]) VALUES ('Booking'), ('Flights'), ('Hotels');
INSERT INTO [ApplicationServices] ([ApplicationID], [ServiceName], [ServiceDescription]) VALUES (1, 'Online booking', 'Book a trip online');
INSERT INTO [SocialNetwork] ([SocialNetworkName], [SocialNetworkIcon], [UserID_Add], [Date_Add]) VALUES ('Network', 'network.png', 1, '2026-01-01 00:00:00');
INSERT INTO [AgentsDictionary] ([AgentID], [LanguageID], [AgentName]) VALUES (1, 1, 'Agent');
INSERT INTO [ApplicationPhoto] ([ApplicationID], [Name_AR], [Name_EN], [Photo], [Sort], [Show]) VALUES (1, 'صورة', 'Photo', 'photo.png', 1, 1);
INSERT INTO [WebsiteInfoSocialNetwork] ([SocialNetworkID], [Link], [Sort], [Show]) VALUES (1, 'https://example.com/travel', 1, 1);
