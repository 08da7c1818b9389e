-- The database the page and src/Modules use (SQLite standing in for SQL Server).
-- Text that SQL Server compares without regard to case is COLLATE NOCASE.

CREATE TABLE SystemSettings (
  CultureInfo NVARCHAR(20) NOT NULL DEFAULT 'en-US',
  InactivityTimeout INT NOT NULL DEFAULT 20,              -- minutes
  FormsBasedAuthentication BIT NOT NULL DEFAULT 0,
  PassiveNode BIT NOT NULL DEFAULT 0,
  ADSyncAutoAddUsers BIT NOT NULL DEFAULT 0,
  AddPrivatePasswordList BIT NOT NULL DEFAULT 0,
  AddSharedPasswordList BIT NOT NULL DEFAULT 0,
  ADNoSecurityGroups INT NOT NULL DEFAULT 1,              -- account left in no group: 0 delete, 2 disable, else keep
  SyncADEnabledStatus BIT NOT NULL DEFAULT 0,
  SyncADDeleteStatus INT NOT NULL DEFAULT 2,              -- account deleted in the directory: 0 delete, 1 disable, else keep
  SyncEmailAddress BIT NOT NULL DEFAULT 0,
  ThemeColour NVARCHAR(20) NOT NULL DEFAULT '#336699'
);

CREATE TABLE Sites (
  SiteID INT PRIMARY KEY NOT NULL,
  SiteLocation NVARCHAR(100) COLLATE NOCASE NOT NULL
);

CREATE TABLE UserAccounts (
  UserID NVARCHAR(100) COLLATE NOCASE PRIMARY KEY NOT NULL, -- DOMAIN\name
  FirstName NVARCHAR(50) NOT NULL DEFAULT '',
  Surname NVARCHAR(50) NOT NULL DEFAULT '',
  EmailAddress NVARCHAR(100) NOT NULL DEFAULT '',
  UserPrincipalName NVARCHAR(100) NOT NULL DEFAULT '',
  Department NVARCHAR(300) NOT NULL DEFAULT '',
  Office NVARCHAR(300) NOT NULL DEFAULT '',
  Enabled BIT NOT NULL DEFAULT 1,
  CultureInfo NVARCHAR(20) NOT NULL DEFAULT '',           -- '' = the site's
  SiteID INT NOT NULL DEFAULT 0
);

CREATE TABLE PrivilegedAccounts (
  PrivilegedAccountID INTEGER PRIMARY KEY,
  UserName NVARCHAR(255) NOT NULL,                        -- the DN the directory binds
  Password BLOB                                           -- 16-byte IV + AES-256-CBC ciphertext
);

CREATE TABLE ADDomains (
  ADDomainNetBIOS NVARCHAR(50) COLLATE NOCASE PRIMARY KEY NOT NULL,
  FQDN NVARCHAR(255) COLLATE NOCASE NOT NULL,
  ADDomainLDAP NVARCHAR(255) COLLATE NOCASE NOT NULL,     -- e.g. dc=corp,dc=local
  DomainControllerFQDN NVARCHAR(255) COLLATE NOCASE NOT NULL DEFAULT '', -- '' = FQDN
  LDAP BIT NOT NULL DEFAULT 1,                            -- 0 = LDAPS on 636
  PAReadID INT NOT NULL                                   -- PrivilegedAccounts
);

CREATE TABLE SecurityGroups (
  SecurityGroupID INTEGER PRIMARY KEY,
  SecurityGroupName NVARCHAR(255) COLLATE NOCASE NOT NULL,
  Description NVARCHAR(255) NOT NULL DEFAULT '',
  ADSecurityGroup BIT NOT NULL DEFAULT 0,
  ADDomainNetBIOS NVARCHAR(50) COLLATE NOCASE NOT NULL DEFAULT '', -- '' for local groups
  ObjectSID NVARCHAR(100) COLLATE NOCASE NOT NULL DEFAULT '',
  ADSyncTime DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',      -- never synchronized
  SiteID INT NOT NULL DEFAULT 0
);

CREATE TABLE SecurityGroupsMembership (
  SGMID INTEGER PRIMARY KEY,
  SecurityGroupID INT NOT NULL,
  UserID NVARCHAR(100) COLLATE NOCASE NOT NULL
);

CREATE TABLE Licenses (
  LicenseType NVARCHAR(50) COLLATE NOCASE NOT NULL,       -- 'Client Access Licenses'
  NoLicenses INT NOT NULL DEFAULT 0,
  TrialPeriod NVARCHAR(50)                                -- set during a trial (no limit)
);

CREATE TABLE PasswordLists (
  PasswordListID INTEGER PRIMARY KEY,
  PasswordList NVARCHAR(255) COLLATE NOCASE NOT NULL,
  Folder BIT NOT NULL DEFAULT 0,
  PrivatePasswordList BIT NOT NULL DEFAULT 0,
  NewUserPermission NVARCHAR(1) NOT NULL DEFAULT ''       -- shared list new users get: V, M or A; '' = none
);

-- A permission of a user or of a security group on a list: V view, M modify, A administer.
CREATE TABLE PasswordListsACL (
  ACLID INTEGER PRIMARY KEY,
  PasswordListID INT NOT NULL,
  UserID NVARCHAR(100) COLLATE NOCASE,
  SecurityGroupID INT,
  Permission NVARCHAR(1) NOT NULL DEFAULT 'V'
);

-- Security administrator roles, held by a user or by a security group's members.
CREATE TABLE SecurityAdministrators (
  SecurityAdminID INTEGER PRIMARY KEY,
  Role NVARCHAR(100) COLLATE NOCASE NOT NULL,
  UserID NVARCHAR(100) COLLATE NOCASE,
  SecurityGroupID INT
);

CREATE TABLE EmailTypes (
  EmailType NVARCHAR(100) COLLATE NOCASE PRIMARY KEY NOT NULL,
  Enabled BIT NOT NULL DEFAULT 0
);

-- Sent by the larger program's mail service; Value1-8 depend on the type.
CREATE TABLE EmailQueue (
  EmailQueueID INTEGER PRIMARY KEY,
  EmailType NVARCHAR(100) COLLATE NOCASE NOT NULL,
  UserID NVARCHAR(100) COLLATE NOCASE NOT NULL,
  EmailAddress NVARCHAR(100) NOT NULL,
  FirstName NVARCHAR(50) NOT NULL,
  Value1 NVARCHAR(1000), Value2 NVARCHAR(1000), Value3 NVARCHAR(1000), Value4 NVARCHAR(1000),
  Value5 NVARCHAR(1000), Value6 NVARCHAR(1000), Value7 NVARCHAR(1000), Value8 NVARCHAR(1000),
  QueuedTime DATETIME NOT NULL
);

CREATE TABLE Auditing (
  AuditingID INTEGER PRIMARY KEY,
  ActivityType NVARCHAR(100) NOT NULL,
  Description NVARCHAR(4000) NOT NULL,
  PasswordListID INT NOT NULL DEFAULT 0,
  PasswordID INT NOT NULL DEFAULT 0,
  UserID NVARCHAR(100) COLLATE NOCASE NOT NULL,
  AuditTime DATETIME NOT NULL
);

CREATE TABLE DebugInfo (
  DebugInfoID INTEGER PRIMARY KEY,
  DebugType NVARCHAR(100) NOT NULL,
  DebugText NVARCHAR(4000) NOT NULL,
  DebugLevel NVARCHAR(20) NOT NULL,
  UserID NVARCHAR(100) COLLATE NOCASE NOT NULL,
  DebugTime DATETIME NOT NULL
);

-- A user's page size for a grid at a screen resolution (0 = no paging).
CREATE TABLE GridSettings (
  UserID NVARCHAR(100) COLLATE NOCASE NOT NULL,
  GridName NVARCHAR(100) COLLATE NOCASE NOT NULL,
  ScreenResolution NVARCHAR(20) NOT NULL,
  PageSize INT NOT NULL,
  PRIMARY KEY (UserID, GridName, ScreenResolution)
);
