-- The database of the server: one table an entity, named as the entity. Each row keeps the values that have no
-- column of their own as XML in Settings. InitDb runs the statements one by one
CREATE TABLE [Tenant] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [Disabled] int NULL DEFAULT (0),
  [Settings] ntext NULL
);
CREATE TABLE [Site] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Enterprise] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [Local] int NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Equipment] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [SiteId] uniqueidentifier NULL,
  [EnterpriseId] uniqueidentifier NULL,
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Device] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [DDI] varchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [EquipmentId] uniqueidentifier NULL,
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [User] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [PolicyId] uniqueidentifier NULL,
  [Password] varchar(255) NULL,
  [UPN] varchar(255) NULL,
  [Disabled] int NULL DEFAULT (0),
  [Deleted] int NULL DEFAULT (0),
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Policy] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Computer] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Peer] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [AddressBook] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [CostCode] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Callback] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Tel] varchar(255) NULL,
  [UserId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Media] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Deleted] int NULL DEFAULT (0),
  [Settings] ntext NULL
);
CREATE TABLE [Service] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Skill] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Campaign] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Statistic] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Package] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [Settings] ntext NULL
);
CREATE TABLE [UserProfile] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [UserId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Directory] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Contact] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [Tel] varchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [ForeignId] varchar(255) NULL,
  [DirectoryId] uniqueidentifier NULL,
  [CompanyId] uniqueidentifier NULL,
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Company] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [DisplayName] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [CompanyWord] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [CompanyId] uniqueidentifier NULL,
  [Word] varchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Folder] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [UserId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Message] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [UserId] uniqueidentifier NULL,
  [CreateUserId] uniqueidentifier NULL,
  [FolderId] uniqueidentifier NULL,
  [ThreadMessageId] uniqueidentifier NULL,
  [Unread] int NULL,
  [Created] datetime NULL,
  [Sent] datetime NULL,
  [Destination] nvarchar(255) NULL,
  [Hash] varchar(255) NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Chat] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Body] varchar(200) NULL,
  [BodyRtf] text NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [UserId] uniqueidentifier NULL,
  [OtherUserId] uniqueidentifier NULL,
  [ThreadChatId] uniqueidentifier NULL,
  [SyncTime] datetime NULL DEFAULT (getdate()),
  [Settings] ntext NULL
);
CREATE TABLE [ExtraData] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [EntityId] uniqueidentifier NULL,
  [EntityType] varchar(2) NULL DEFAULT (''),
  [Type] varchar(255) NULL,
  [SmallData] varchar(255) NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Questionnaire] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Survey] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [QuestionnaireId] uniqueidentifier NULL,
  [Deleted] int NULL DEFAULT (0),
  [Settings] ntext NULL
);
CREATE TABLE [SurveyRecord] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [SurveyId] uniqueidentifier NULL,
  [CallHistoryId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [Task] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Deleted] int NULL DEFAULT (0),
  [Settings] ntext NULL
);
CREATE TABLE [CampaignQueue] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [CampaignId] uniqueidentifier NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Settings] ntext NULL
);
CREATE TABLE [Group] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ShortName] varchar(255) NULL,
  [Name] nvarchar(255) NULL,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [ParentGroupId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [LinkGroupEntity] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [GroupId] uniqueidentifier NULL,
  [EntityId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [LinkSkillEntity] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [SkillId] uniqueidentifier NULL,
  [EntityId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [LinkPolicyEntity] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [PolicyId] uniqueidentifier NULL,
  [EntityId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [CallHistory] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [Start] datetime NULL,
  [Finish] datetime NULL,
  [Direction] varchar(255) NULL,
  [External] int NULL,
  [Recorded] int NULL,
  [Flag] varchar(255) NULL,
  [DurationTotal] int NULL,
  [DurationRinging] int NULL,
  [DurationConnected] int NULL,
  [DurationHeld] int NULL,
  [EquipmentId] uniqueidentifier NULL,
  [CallerContactId] uniqueidentifier NULL,
  [CalledContactId] uniqueidentifier NULL,
  [CallerTel] varchar(255) NULL,
  [CalledTel] varchar(255) NULL,
  [Missed] int NULL,
  [Deleted] int NULL DEFAULT (0),
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [ConnectionHistory] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [CallHistoryId] uniqueidentifier NULL,
  [DeviceId] uniqueidentifier NULL,
  [UserId] uniqueidentifier NULL,
  [Start] datetime NULL,
  [Finish] datetime NULL,
  [Direction] varchar(255) NULL,
  [ContactTel] varchar(255) NULL,
  [LastState] varchar(255) NULL,
  [DurationTotal] int NULL,
  [EquipmentId] uniqueidentifier NULL,
  [TenantId] uniqueidentifier NULL,
  [Settings] ntext NULL
);
CREATE TABLE [AcdSessionHistory] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [ClassType] varchar(2) NULL DEFAULT (''),
  [DeviceId] uniqueidentifier NULL,
  [UserId] uniqueidentifier NULL,
  [Start] datetime NULL,
  [DurationTotal] int NULL,
  [Settings] ntext NULL
);
CREATE TABLE [SessionHistory] (
  [Id] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [UserId] uniqueidentifier NULL,
  [Application] varchar(255) NULL,
  [Host] varchar(255) NULL,
  [Start] datetime NULL,
  [Finish] datetime NULL,
  [Settings] ntext NULL
);
CREATE TABLE [SystemPage] (
  [Id] varchar(50) NOT NULL PRIMARY KEY,
  [Name] nvarchar(255) NULL,
  [Settings] ntext NULL
);
