-- Creates every table that the page's data source and the product's classes use.
-- Flags are declared bit, so the SQLite provider returns them as Booleans.
CREATE TABLE UserAccounts (
    UserID TEXT PRIMARY KEY,
    FirstName TEXT NOT NULL,
    Surname TEXT NOT NULL,
    SiteID INTEGER NOT NULL DEFAULT 0
);
CREATE TABLE SecurityGroups (
    SecurityGroupID INTEGER PRIMARY KEY,
    SecurityGroupName TEXT NOT NULL,
    ADSecurityGroup bit NOT NULL DEFAULT 0,
    SiteID INTEGER NOT NULL DEFAULT 0
);
CREATE TABLE SecurityGroupsMembership (
    SecurityGroupID INTEGER NOT NULL REFERENCES SecurityGroups,
    UserID TEXT NOT NULL REFERENCES UserAccounts
);
CREATE TABLE PasswordListTemplates (
    PasswordListTemplateID INTEGER PRIMARY KEY,
    PasswordList TEXT NOT NULL,
    ImageFileName TEXT NOT NULL DEFAULT ''
);
-- One access entry: either a user (UserID) or a security group (SecurityGroupID).
CREATE TABLE PasswordListTemplatesACL (
    PasswordListTemplateACLID INTEGER PRIMARY KEY,
    PasswordListTemplateID INTEGER NOT NULL REFERENCES PasswordListTemplates,
    UserID TEXT REFERENCES UserAccounts,
    SecurityGroupID INTEGER REFERENCES SecurityGroups,
    Permissions TEXT NOT NULL,
    MobileAccess bit NOT NULL DEFAULT 1
);
CREATE TABLE SecurityAdministrators (
    UserID TEXT NOT NULL REFERENCES UserAccounts,
    Role TEXT NOT NULL
);
CREATE TABLE GridSettings (
    UserID TEXT NOT NULL,
    GridName TEXT NOT NULL,
    ScreenResolution TEXT NOT NULL,
    Setting TEXT NOT NULL
);
CREATE TABLE DebugInfo (
    DateTime datetime NOT NULL,
    Category TEXT NOT NULL,
    Details TEXT NOT NULL,
    Type TEXT NOT NULL
);
