-- FENROTOR FlexReport: the main database's schema for SQL Server.
-- Tables and columns as the database administration tool (004_BrisaNex) defines them: its SQL Server
-- CREATE TABLE / ALTER TABLE / CREATE INDEX statements (Form1.5.vb, Form1.3.vb), and for tables it
-- creates only on Access, its Access CREATE TABLE statements (Form1.3.vb, Form1.4.vb) in SQL Server types.
-- Run it in an empty database.

CREATE TABLE [dbo].[log](
	[ServerName] [nvarchar](100) NOT NULL,
	[DateTime] [datetime] NOT NULL,
	[AppName] [nvarchar](100) NOT NULL,
	[MaxLic] [int] NULL,
	[UsedLic] [int] NULL,
	[Linger] [int] NULL)
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[log] ([ServerName] ASC, [DateTime] ASC, [AppName] ASC)
GO

CREATE TABLE [dbo].[tblUserDetailedLog](
	[ServerName] [nvarchar](100) NOT NULL,
	[UserName] [nvarchar](100) NOT NULL,
	[UserHost] [nvarchar](100) NOT NULL,
	[AppName] [nvarchar](100) NOT NULL,
	[DateField] [datetime] NULL,
	[LingerDate] [datetime] NULL,
	[CheckedOutDate] [datetime] NULL,
	[LicHandle] [int] NULL,
	[Licenses] [int] NULL,
	[ID] [int] IDENTITY(1,1) NOT NULL,
	[ProjectID] [int] NULL)
GO
CREATE INDEX dt ON [dbo].[tblUserDetailedLog](CheckedOutDate)
GO
CREATE NONCLUSTERED INDEX [IX_tblUserDetailedLog_DateField] ON [dbo].[tblUserDetailedLog] ([DateField] ASC) INCLUDE ([CheckedOutDate])
GO
CREATE NONCLUSTERED INDEX [_IX_tblUserDetailedLog_AppName_DateField] ON [dbo].[tblUserDetailedLog] ([AppName], [DateField]) INCLUDE ([LicHandle])
GO

CREATE TABLE [dbo].[tblUserDetailedLogPrev](
	[ServerName] [nvarchar](100) NULL,
	[UserName] [nvarchar](100) NULL,
	[UserHost] [nvarchar](100) NULL,
	[AppName] [nvarchar](100) NULL,
	[DateField] [datetime] NULL,
	[LingerDate] [datetime] NULL,
	[CheckedOutDate] [datetime] NULL,
	[LicHandle] [int] NULL,
	[Licenses] [int] NULL,
	[CheckedOutDateOrg] [datetime] NULL,
	[LicenseSystem] [nvarchar](100) NULL,
	[ProjectID] [int] NULL)
GO
CREATE NONCLUSTERED INDEX [IX_tblUserDetailedLogprev_Datefield] ON [dbo].[tblUserDetailedLogPrev] ([DateField] ASC) INCLUDE ([CheckedOutDate])
GO

CREATE TABLE [dbo].[tblUserCompleteDetailedLog](
	[ServerName] [nvarchar](100) NULL,
	[UserName] [nvarchar](100) NULL,
	[UserHost] [nvarchar](100) NULL,
	[AppName] [nvarchar](100) NULL,
	[DateField] [datetime] NULL,
	[LingerDate] [datetime] NULL,
	[CheckedOutDate] [datetime] NULL,
	[LicHandle] [int] NULL,
	[Licenses] [int] NULL)
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[tblUserCompleteDetailedLog] ([DateField] ASC, [ServerName] ASC, [UserName] ASC, [UserHost] ASC, [AppName] ASC, [CheckedOutDate] ASC, [LicHandle] ASC)
GO

CREATE TABLE [dbo].[UserDetailedLogTemp](
	[ServerName] [int] NULL,
	[UserName] [int] NULL,
	[UserHost] [int] NULL,
	[AppName] [int] NULL,
	[DateField] [datetime] NULL,
	[LingerValue] [int] NULL,
	[Licenses] [int] NULL,
	[ID] [int] NULL,
	[ProjectID] [int] NULL)
GO
CREATE NONCLUSTERED INDEX [IDIndex] ON [dbo].[UserDetailedLogTemp] ([ID])
GO
CREATE NONCLUSTERED INDEX [IX_UserDetailedLogTemp_UserName] ON [dbo].[UserDetailedLogTemp] ([UserName]) INCLUDE ([ServerName], [UserHost], [AppName])
GO
CREATE NONCLUSTERED INDEX [groupindex] ON [dbo].[UserDetailedLogTemp] ([DateField]) INCLUDE ([ServerName], [UserName], [UserHost], [AppName], [LingerValue], [Licenses], [ProjectID])
GO

CREATE TABLE [dbo].[tblDeniedUserLog](
	[UserName] [nvarchar](100) NOT NULL,
	[HostName] [nvarchar](100) NOT NULL,
	[AppName] [nvarchar](100) NOT NULL,
	[FirstDenial] [datetime] NULL,
	[LastDenial] [datetime] NULL,
	[OUT] [datetime] NULL,
	[Denials] [int] NULL)
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[tblDeniedUserLog] ([UserName] ASC, [HostName] ASC, [AppName] ASC, [FirstDenial] ASC, [LastDenial] ASC, [OUT] ASC, [Denials] ASC)
GO

CREATE TABLE [dbo].[tblPingedHosts](
	[ServerName] [nvarchar](100) NOT NULL,
	[UserName] [nvarchar](100) NOT NULL,
	[UserHost] [nvarchar](100) NOT NULL,
	[AppName] [nvarchar](100) NOT NULL,
	[CheckedOutDate] [datetime] NULL,
	[LingerDate] [datetime] NULL,
	[LicHandle] [int] NULL,
	[PingDate] [datetime] NULL,
	[PingResult] [nvarchar](100) NULL)
GO

CREATE TABLE [dbo].[tblAppName](
	[AppName] [nvarchar](100) NOT NULL PRIMARY KEY,
	[Description] [nvarchar](255) NULL,
	[NoLog] [bit] NULL,
	[EmailNotificationPercentageLevel] [int] NULL,
	[EmailNotificationLicensesLeft] [int] NULL,
	[EmailNotificationLicensesMax] [int] NULL,
	[EmailNotificationDenials] [bit] NULL,
	[MaxLic] [int] NULL,
	[PriceFactorPerHour] [real] NULL,
	[DisplayAsUser] [bit] NULL,
	[AppID] [int] IDENTITY(1,1) NOT NULL)
GO

CREATE TABLE [dbo].[tblServerNames](
	[ServerName] [nvarchar](200) NOT NULL,
	[Description] [nvarchar](255) NULL,
	[MaxLic] [int] NULL,
	[EmailNotificationPing] [bit] NULL,
	[ServerID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY)
GO

CREATE TABLE [dbo].[tblUserDetails](
	[UserName] [nvarchar](200) NOT NULL PRIMARY KEY,
	[UserDescription1] [nvarchar](255) NULL,
	[UserDescription2] [nvarchar](255) NULL,
	[UserDescription3] [nvarchar](255) NULL,
	[UserID] [int] IDENTITY(1,1) NOT NULL)
GO

CREATE TABLE [dbo].[tblHostDetails](
	[HostName] [nvarchar](200) NOT NULL PRIMARY KEY,
	[HostDescription1] [nvarchar](255) NULL,
	[HostDescription2] [nvarchar](255) NULL,
	[HostIPv4] [nvarchar](15) NULL,
	[HostIPv6] [nvarchar](39) NULL,
	[HostID] [int] IDENTITY(1,1) NOT NULL)
GO

CREATE TABLE [dbo].[tblGroups](
	[GroupId] [int] IDENTITY(1,1) NOT NULL,
	[GroupName] [nvarchar](100) NOT NULL,
	[GroupDescription] [nvarchar](255) NULL,
	[MaxLic] [int] NULL,
	[PropertiesID] [int] NULL)
GO

CREATE TABLE [dbo].[tblHostGroups](
	[HostGroupId] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[HostGroupName] [nvarchar](100) NOT NULL,
	[HostGroupDescription] [nvarchar](255) NULL,
	[MaxLic] [int] NULL,
	[PropertiesID] [int] NULL)
GO

CREATE TABLE [dbo].[tblUserNameGroup](
	[UserName] [int] NULL,
	[GroupId] [int] NULL,
	[UserGroupID] [int] IDENTITY(1,1) NOT NULL,
	CONSTRAINT [PK_tblUserNameGroup] PRIMARY KEY ([UserGroupID]))
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[tblUserNameGroup] ([UserName] ASC, [GroupId] ASC)
GO

CREATE TABLE [dbo].[tblUserNameHostGroup](
	[HostName] [int] NULL,
	[HostGroupId] [int] NULL,
	[UserNameHostGroupID] [int] IDENTITY(1,1) NOT NULL,
	CONSTRAINT [PK_tblUserNameHostGroup] PRIMARY KEY ([UserNameHostGroupID]))
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[tblUserNameHostGroup] ([HostName] ASC, [HostGroupId] ASC)
GO

CREATE TABLE [dbo].[tblAppGroups](
	[AppGroupName] [nvarchar](255) NOT NULL PRIMARY KEY,
	[Description] [nvarchar](255) NULL,
	[MaxLic] [int] NULL)
GO

CREATE TABLE [dbo].[tblAppGroupsJunction](
	[AppGroupName] [nvarchar](100) NOT NULL,
	[AppName] [int] NULL)
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[tblAppGroupsJunction] ([AppGroupName] ASC, [AppName] ASC)
GO

CREATE TABLE [dbo].[tblServerGroups](
	[ServerGroupName] [nvarchar](200) NOT NULL PRIMARY KEY,
	[Description] [nvarchar](255) NULL,
	[MaxLic] [int] NULL)
GO

CREATE TABLE [dbo].[tblServerGroupsJunction](
	[ServerGroupName] [nvarchar](100) NOT NULL,
	[ServerName] [int] NULL)
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[tblServerGroupsJunction] ([ServerGroupName] ASC, [ServerName] ASC)
GO

CREATE TABLE [dbo].[tblWildcard](
	[ItemType] [nvarchar](10) NOT NULL,
	[Wildcard] [nvarchar](100) NOT NULL,
	[ItemGroup] [nvarchar](100) NOT NULL)
GO

CREATE TABLE [dbo].[tblProjects](
	[ProjectID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[Project] [nvarchar](50) NOT NULL,
	[IsActive] [smallint] NULL CONSTRAINT [DF_tblProjects_IsActive] DEFAULT ((1)))
GO
CREATE UNIQUE NONCLUSTERED INDEX [unique] ON [dbo].[tblProjects] ([Project] ASC)
GO

CREATE TABLE [dbo].[tblPropertiesList](
	[PropertiesID] [int] IDENTITY(1,1) NOT NULL,
	[PropertiesName] [varchar](200) NULL,
	[Updated_On] [datetime] NULL,
	[PropertiesType] [varchar](50) NULL,
	CONSTRAINT [PK_tblPropertiesList] PRIMARY KEY CLUSTERED ([PropertiesID] ASC))
GO
