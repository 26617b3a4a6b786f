CREATE TABLE Users (UserID TEXT PRIMARY KEY, FullName TEXT NOT NULL, EmailAddress TEXT NOT NULL DEFAULT '', SiteID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName TEXT NOT NULL, ADSecurityGroup BOOLEAN NOT NULL, SiteID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, PasswordList TEXT NOT NULL);
-- Permissions: V (view), M (modify), A (administrator of the list)
CREATE TABLE PasswordListsACL (PasswordListID INTEGER NOT NULL, UserID TEXT NOT NULL, Permissions TEXT NOT NULL);
CREATE TABLE Passwords (PasswordID INTEGER PRIMARY KEY, PasswordListID INTEGER NOT NULL, Title TEXT NOT NULL);
-- one entry a user account (UserID) or security group (SecurityGroupID); Permissions: V or M
CREATE TABLE PasswordsACL (PasswordACLID INTEGER PRIMARY KEY, PasswordID INTEGER NOT NULL, UserID TEXT, SecurityGroupID INTEGER, Permissions TEXT NOT NULL,
  AccessExpiresAt DATETIME, AccessExpiresOnPasswordChange BOOLEAN NOT NULL DEFAULT 0, ResetPasswordAccessExpires BOOLEAN NOT NULL DEFAULT 0, AccessNotes TEXT NOT NULL DEFAULT '');
CREATE TABLE Auditing (AuditingID INTEGER PRIMARY KEY, DateTime DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, UserID TEXT, Activity TEXT NOT NULL, Description TEXT NOT NULL,
  PasswordListID INTEGER, PasswordID INTEGER);
CREATE TABLE GridSettings (UserID TEXT NOT NULL, GridName TEXT NOT NULL, ScreenResolution TEXT NOT NULL, PageSize INTEGER NOT NULL, PRIMARY KEY (UserID, GridName, ScreenResolution));
