-- Creates the five security tables. A table that already exists is left as it is, so the
-- script can run again on the same database. Column order follows what the data layer reads.
-- The component writes NULL log texts (e.g. an empty source), so only the log's type and dates are required.
IF OBJECT_ID('SecurityLog', 'U') IS NULL
CREATE TABLE SecurityLog (
    SecurityLog_ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SecurityLog PRIMARY KEY,
    SecurityLog_Type tinyint NOT NULL,
    SecurityLog_Date datetime NOT NULL,
    SecurityLog_Time datetime NOT NULL,
    SecurityLog_Source varchar(255) NULL,
    SecurityLog_Category varchar(255) NULL,
    SecurityLog_User varchar(255) NULL,
    SecurityLog_Computer varchar(255) NULL,
    SecurityLog_Description varchar(1000) NULL,
    SecurityLog_Data varchar(1000) NULL,
    SecurityLog_Application varchar(20) NULL
);

IF OBJECT_ID('SecurityPolicies', 'U') IS NULL
CREATE TABLE SecurityPolicies (
    SecurityPolicies_ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SecurityPolicies PRIMARY KEY,
    SecurityPolicies_Key int NOT NULL,
    SecurityPolicies_Value varchar(255) NULL
);

IF OBJECT_ID('SecurityRoles', 'U') IS NULL
CREATE TABLE SecurityRoles (
    SecurityRoles_ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SecurityRoles PRIMARY KEY,
    SecurityRoles_Name varchar(50) NULL,
    SecurityRoles_Authorization varchar(800) NULL,
    SecurityRoles_Application varchar(20) NULL,
    SecurityRoles_Description varchar(500) NULL
);

IF OBJECT_ID('SecurityUserRoles', 'U') IS NULL
CREATE TABLE SecurityUserRoles (
    SecurityUserRoles_ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SecurityUserRoles PRIMARY KEY,
    SecurityUserRoles_UserID int NOT NULL,
    SecurityUserRoles_RoleID int NOT NULL
);

IF OBJECT_ID('SecurityUsers', 'U') IS NULL
CREATE TABLE SecurityUsers (
    SecurityUsers_ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SecurityUsers PRIMARY KEY,
    SecurityUsers_FirstName varchar(50) NULL,
    SecurityUsers_LastName varchar(50) NULL,
    SecurityUsers_Initial varchar(50) NULL,
    SecurityUsers_UserName varchar(50) NULL,
    SecurityUsers_Password varchar(350) NULL,
    SecurityUsers_ResetPwd bit NOT NULL,
    SecurityUsers_Notes text NULL,
    SecurityUsers_ExtendedProp text NULL,
    SecurityUsers_PasswordDate datetime NULL,
    SecurityUsers_Disabled bit NOT NULL,
    SecurityUsers_NoPwdExpiration bit NOT NULL,
    SecurityUsers_LockoutStart datetime NULL,
    SecurityUsers_PwdHx varchar(350) NULL
);
