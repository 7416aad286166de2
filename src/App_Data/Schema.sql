CREATE TABLE [SystemSettings] (
    AuthenticationOption NVARCHAR(10) NOT NULL DEFAULT '',
    BuildNo INT NOT NULL DEFAULT 0,
    SAMLLogoutURL NVARCHAR(500) NOT NULL DEFAULT '',
    HASAMLLogoutURL NVARCHAR(500) NOT NULL DEFAULT '',
    BaseColor NVARCHAR(20) NOT NULL DEFAULT '',
    DialogTitle NVARCHAR(100) NOT NULL DEFAULT '',
    DialogLogoFileName NVARCHAR(255) NOT NULL DEFAULT ''
);

CREATE TABLE [UserAccounts] (
    UserID NVARCHAR(100) NOT NULL PRIMARY KEY,
    FirstName NVARCHAR(100) NOT NULL DEFAULT '',
    Surname NVARCHAR(100) NOT NULL DEFAULT '',
    EmailAddress NVARCHAR(255) NOT NULL DEFAULT '',
    AuthenticationOption NVARCHAR(10) NOT NULL DEFAULT '-1',
    Enabled BIT NOT NULL DEFAULT 1
);

CREATE TABLE [UserAccountPolicies] (
    UserAccountPolicyID INT NOT NULL PRIMARY KEY,
    AuthenticationOption NVARCHAR(10) NOT NULL DEFAULT '',
    OrderIndex INT NOT NULL DEFAULT 0,
    Enabled BIT NOT NULL DEFAULT 1
);

CREATE TABLE [UserAccountPoliciesACL] (
    UserAccountPolicyID INT NOT NULL,
    UserID NVARCHAR(100) NOT NULL DEFAULT '0',
    SecurityGroupID INT NOT NULL DEFAULT 0
);

CREATE TABLE [SecurityGroupsMembership] (
    SecurityGroupID INT NOT NULL,
    UserID NVARCHAR(100) NOT NULL
);

CREATE TABLE [Auditing] (
    AuditDate DATETIME NOT NULL,
    UserID NVARCHAR(100) NULL,
    FirstName NVARCHAR(100) NULL,
    Surname NVARCHAR(100) NULL,
    Activity NVARCHAR(50) NOT NULL,
    Description NVARCHAR(1000) NOT NULL,
    IPAddress NVARCHAR(50) NOT NULL,
    PasswordListID INT NULL,
    PasswordID INT NULL,
    Platform INT NOT NULL
);

INSERT INTO [SystemSettings] (AuthenticationOption, BuildNo, SAMLLogoutURL, HASAMLLogoutURL, BaseColor, DialogTitle, DialogLogoFileName)
VALUES ('0', 8806, '', '', '#1f4e79', '', 'dialog_logo.png');
