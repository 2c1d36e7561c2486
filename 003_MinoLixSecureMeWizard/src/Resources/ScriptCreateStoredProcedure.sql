-- Creates the stored procedures of the security data layer. The script runs as one command, so each
-- procedure is dropped if present and created again through EXEC, and the script can run again.
-- The readers take columns by position and cast them without null checks, so rows come back with
-- ISNULL values (a user's LockoutStart reads as 1900-01-01 when none is set).

IF OBJECT_ID('[dbo].[usp_InsertSecurityLog]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_InsertSecurityLog];
EXEC('CREATE PROCEDURE [dbo].[usp_InsertSecurityLog] @SecurityLog_Type tinyint, @SecurityLog_Date datetime,
    @SecurityLog_Time datetime, @SecurityLog_Source varchar(255), @SecurityLog_Category varchar(255),
    @SecurityLog_User varchar(255), @SecurityLog_Computer varchar(255), @SecurityLog_Description varchar(1000),
    @SecurityLog_Data varchar(1000), @SecurityLog_Application varchar(20)
AS
SET NOCOUNT ON
INSERT INTO [dbo].[SecurityLog] (SecurityLog_Type, SecurityLog_Date, SecurityLog_Time, SecurityLog_Source,
    SecurityLog_Category, SecurityLog_User, SecurityLog_Computer, SecurityLog_Description, SecurityLog_Data, SecurityLog_Application)
VALUES (@SecurityLog_Type, @SecurityLog_Date, @SecurityLog_Time, @SecurityLog_Source, @SecurityLog_Category,
    @SecurityLog_User, @SecurityLog_Computer, @SecurityLog_Description, @SecurityLog_Data, @SecurityLog_Application)');

IF OBJECT_ID('[dbo].[_SecurityLog_Purge]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityLog_Purge];
EXEC('CREATE PROCEDURE [dbo].[_SecurityLog_Purge]
AS
SET NOCOUNT ON
DELETE FROM [dbo].[SecurityLog]');

IF OBJECT_ID('[dbo].[_SecurityLog_ByUser]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityLog_ByUser];
EXEC('CREATE PROCEDURE [dbo].[_SecurityLog_ByUser] @AppCode varchar(20), @UserName varchar(255)
AS
SET NOCOUNT ON
SELECT SecurityLog_ID, SecurityLog_Type, SecurityLog_Date, SecurityLog_Time, ISNULL(SecurityLog_Source, '''') AS SecurityLog_Source,
    ISNULL(SecurityLog_Category, '''') AS SecurityLog_Category, ISNULL(SecurityLog_User, '''') AS SecurityLog_User,
    ISNULL(SecurityLog_Computer, '''') AS SecurityLog_Computer, ISNULL(SecurityLog_Description, '''') AS SecurityLog_Description,
    ISNULL(SecurityLog_Data, '''') AS SecurityLog_Data
FROM [dbo].[SecurityLog]
WHERE ISNULL(SecurityLog_Application, '''') = ISNULL(@AppCode, '''') AND SecurityLog_User = @UserName
ORDER BY SecurityLog_ID');

IF OBJECT_ID('[dbo].[_SecurityLog_ByDate]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityLog_ByDate];
EXEC('CREATE PROCEDURE [dbo].[_SecurityLog_ByDate] @StartDate datetime, @EndDate datetime, @AppCode varchar(20)
AS
SET NOCOUNT ON
SELECT SecurityLog_ID, SecurityLog_Type, SecurityLog_Date, SecurityLog_Time, ISNULL(SecurityLog_Source, '''') AS SecurityLog_Source,
    ISNULL(SecurityLog_Category, '''') AS SecurityLog_Category, ISNULL(SecurityLog_User, '''') AS SecurityLog_User,
    ISNULL(SecurityLog_Computer, '''') AS SecurityLog_Computer, ISNULL(SecurityLog_Description, '''') AS SecurityLog_Description,
    ISNULL(SecurityLog_Data, '''') AS SecurityLog_Data
FROM [dbo].[SecurityLog]
WHERE ISNULL(SecurityLog_Application, '''') = ISNULL(@AppCode, '''') AND SecurityLog_Date BETWEEN @StartDate AND @EndDate
ORDER BY SecurityLog_ID');

IF OBJECT_ID('[dbo].[_SecurityLog_ByDescription]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityLog_ByDescription];
EXEC('CREATE PROCEDURE [dbo].[_SecurityLog_ByDescription] @Description varchar(1000), @AppCode varchar(20)
AS
SET NOCOUNT ON
SELECT SecurityLog_ID, SecurityLog_Type, SecurityLog_Date, SecurityLog_Time, ISNULL(SecurityLog_Source, '''') AS SecurityLog_Source,
    ISNULL(SecurityLog_Category, '''') AS SecurityLog_Category, ISNULL(SecurityLog_User, '''') AS SecurityLog_User,
    ISNULL(SecurityLog_Computer, '''') AS SecurityLog_Computer, ISNULL(SecurityLog_Description, '''') AS SecurityLog_Description,
    ISNULL(SecurityLog_Data, '''') AS SecurityLog_Data
FROM [dbo].[SecurityLog]
WHERE ISNULL(SecurityLog_Application, '''') = ISNULL(@AppCode, '''') AND SecurityLog_Description LIKE ''%'' + @Description + ''%''
ORDER BY SecurityLog_ID');

IF OBJECT_ID('[dbo].[usp_InsertSecurityUser]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_InsertSecurityUser];
EXEC('CREATE PROCEDURE [dbo].[usp_InsertSecurityUser] @SecurityUsers_FirstName varchar(50), @SecurityUsers_LastName varchar(50),
    @SecurityUsers_Initial varchar(50), @SecurityUsers_UserName varchar(50), @SecurityUsers_Password varchar(350),
    @SecurityUsers_ResetPwd bit, @SecurityUsers_Notes text, @SecurityUsers_ExtendedProp text, @SecurityUsers_PasswordDate datetime,
    @SecurityUsers_Disabled bit, @SecurityUsers_NoPwdExpiration bit, @SecurityUsers_LockoutStart datetime,
    @SecurityUsers_PwdHx varchar(350), @SecurityUsers_ID int OUTPUT
AS
SET NOCOUNT ON
INSERT INTO [dbo].[SecurityUsers] (SecurityUsers_FirstName, SecurityUsers_LastName, SecurityUsers_Initial, SecurityUsers_UserName,
    SecurityUsers_Password, SecurityUsers_ResetPwd, SecurityUsers_Notes, SecurityUsers_ExtendedProp, SecurityUsers_PasswordDate,
    SecurityUsers_Disabled, SecurityUsers_NoPwdExpiration, SecurityUsers_LockoutStart, SecurityUsers_PwdHx)
VALUES (@SecurityUsers_FirstName, @SecurityUsers_LastName, @SecurityUsers_Initial, @SecurityUsers_UserName,
    @SecurityUsers_Password, @SecurityUsers_ResetPwd, @SecurityUsers_Notes, @SecurityUsers_ExtendedProp, @SecurityUsers_PasswordDate,
    @SecurityUsers_Disabled, @SecurityUsers_NoPwdExpiration, @SecurityUsers_LockoutStart, @SecurityUsers_PwdHx)
SET @SecurityUsers_ID = SCOPE_IDENTITY()');

IF OBJECT_ID('[dbo].[usp_UpdateSecurityUser]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_UpdateSecurityUser];
EXEC('CREATE PROCEDURE [dbo].[usp_UpdateSecurityUser] @SecurityUsers_ID int, @SecurityUsers_FirstName varchar(50),
    @SecurityUsers_LastName varchar(50), @SecurityUsers_Initial varchar(50), @SecurityUsers_UserName varchar(50),
    @SecurityUsers_Password varchar(350), @SecurityUsers_ResetPwd bit, @SecurityUsers_Notes text, @SecurityUsers_ExtendedProp text,
    @SecurityUsers_PasswordDate datetime, @SecurityUsers_Disabled bit, @SecurityUsers_NoPwdExpiration bit,
    @SecurityUsers_LockoutStart datetime, @SecurityUsers_PwdHx varchar(350)
AS
SET NOCOUNT ON
UPDATE [dbo].[SecurityUsers] SET SecurityUsers_FirstName = @SecurityUsers_FirstName, SecurityUsers_LastName = @SecurityUsers_LastName,
    SecurityUsers_Initial = @SecurityUsers_Initial, SecurityUsers_UserName = @SecurityUsers_UserName,
    SecurityUsers_Password = @SecurityUsers_Password, SecurityUsers_ResetPwd = @SecurityUsers_ResetPwd,
    SecurityUsers_Notes = @SecurityUsers_Notes, SecurityUsers_ExtendedProp = @SecurityUsers_ExtendedProp,
    SecurityUsers_PasswordDate = @SecurityUsers_PasswordDate, SecurityUsers_Disabled = @SecurityUsers_Disabled,
    SecurityUsers_NoPwdExpiration = @SecurityUsers_NoPwdExpiration, SecurityUsers_LockoutStart = @SecurityUsers_LockoutStart,
    SecurityUsers_PwdHx = @SecurityUsers_PwdHx
WHERE SecurityUsers_ID = @SecurityUsers_ID');

IF OBJECT_ID('[dbo].[usp_InsertUpdateSecurityUser]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_InsertUpdateSecurityUser];
EXEC('CREATE PROCEDURE [dbo].[usp_InsertUpdateSecurityUser] @SecurityUsers_ID int, @SecurityUsers_FirstName varchar(50),
    @SecurityUsers_LastName varchar(50), @SecurityUsers_Initial varchar(50), @SecurityUsers_UserName varchar(50),
    @SecurityUsers_Password varchar(350), @SecurityUsers_ResetPwd bit, @SecurityUsers_Notes text, @SecurityUsers_ExtendedProp text,
    @SecurityUsers_PasswordDate datetime, @SecurityUsers_Disabled bit, @SecurityUsers_NoPwdExpiration bit,
    @SecurityUsers_LockoutStart datetime, @SecurityUsers_PwdHx varchar(350)
AS
SET NOCOUNT ON
IF EXISTS (SELECT * FROM [dbo].[SecurityUsers] WHERE SecurityUsers_ID = @SecurityUsers_ID)
    EXEC [dbo].[usp_UpdateSecurityUser] @SecurityUsers_ID, @SecurityUsers_FirstName, @SecurityUsers_LastName, @SecurityUsers_Initial,
        @SecurityUsers_UserName, @SecurityUsers_Password, @SecurityUsers_ResetPwd, @SecurityUsers_Notes, @SecurityUsers_ExtendedProp,
        @SecurityUsers_PasswordDate, @SecurityUsers_Disabled, @SecurityUsers_NoPwdExpiration, @SecurityUsers_LockoutStart, @SecurityUsers_PwdHx
ELSE
    EXEC [dbo].[usp_InsertSecurityUser] @SecurityUsers_FirstName, @SecurityUsers_LastName, @SecurityUsers_Initial,
        @SecurityUsers_UserName, @SecurityUsers_Password, @SecurityUsers_ResetPwd, @SecurityUsers_Notes, @SecurityUsers_ExtendedProp,
        @SecurityUsers_PasswordDate, @SecurityUsers_Disabled, @SecurityUsers_NoPwdExpiration, @SecurityUsers_LockoutStart,
        @SecurityUsers_PwdHx, @SecurityUsers_ID OUTPUT');

IF OBJECT_ID('[dbo].[usp_SelectSecurityUsersAll]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_SelectSecurityUsersAll];
EXEC('CREATE PROCEDURE [dbo].[usp_SelectSecurityUsersAll] @SecurityUsers_UserName varchar(50) = NULL
AS
SET NOCOUNT ON
SELECT SecurityUsers_ID, ISNULL(SecurityUsers_FirstName, '''') AS SecurityUsers_FirstName, ISNULL(SecurityUsers_LastName, '''') AS SecurityUsers_LastName,
    ISNULL(SecurityUsers_Initial, '''') AS SecurityUsers_Initial, ISNULL(SecurityUsers_UserName, '''') AS SecurityUsers_UserName,
    ISNULL(SecurityUsers_Password, '''') AS SecurityUsers_Password, SecurityUsers_ResetPwd, ISNULL(SecurityUsers_Notes, '''') AS SecurityUsers_Notes,
    ISNULL(SecurityUsers_ExtendedProp, '''') AS SecurityUsers_ExtendedProp, ISNULL(SecurityUsers_PasswordDate, GETDATE()) AS SecurityUsers_PasswordDate,
    SecurityUsers_Disabled, SecurityUsers_NoPwdExpiration,
    ISNULL(SecurityUsers_LockoutStart, CAST(''1900-01-01T00:00:00'' AS datetime)) AS SecurityUsers_LockoutStart, ISNULL(SecurityUsers_PwdHx, '''') AS SecurityUsers_PwdHx
FROM [dbo].[SecurityUsers]
WHERE @SecurityUsers_UserName IS NULL OR SecurityUsers_UserName = @SecurityUsers_UserName
ORDER BY SecurityUsers_ID');

-- The same user row for one name.
IF OBJECT_ID('[dbo].[usp_SelectSecurityUsersBySecurityUsers_UserName]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_SelectSecurityUsersBySecurityUsers_UserName];
EXEC('CREATE PROCEDURE [dbo].[usp_SelectSecurityUsersBySecurityUsers_UserName] @SecurityUsers_UserName varchar(50)
AS
SET NOCOUNT ON
EXEC [dbo].[usp_SelectSecurityUsersAll] @SecurityUsers_UserName');

IF OBJECT_ID('[dbo].[usp_DeleteSecurityUserByName]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_DeleteSecurityUserByName];
EXEC('CREATE PROCEDURE [dbo].[usp_DeleteSecurityUserByName] @SecurityUsers_UserName varchar(50)
AS
SET NOCOUNT ON
DELETE FROM [dbo].[SecurityUserRoles] WHERE SecurityUserRoles_UserID IN
    (SELECT SecurityUsers_ID FROM [dbo].[SecurityUsers] WHERE SecurityUsers_UserName = @SecurityUsers_UserName)
DELETE FROM [dbo].[SecurityUsers] WHERE SecurityUsers_UserName = @SecurityUsers_UserName');

IF OBJECT_ID('[dbo].[_SecurityUsers_GetUserID]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityUsers_GetUserID];
EXEC('CREATE PROCEDURE [dbo].[_SecurityUsers_GetUserID] @UserName varchar(50), @UserID int OUTPUT
AS
SET NOCOUNT ON
SET @UserID = NULL
SELECT @UserID = SecurityUsers_ID FROM [dbo].[SecurityUsers] WHERE SecurityUsers_UserName = @UserName');

IF OBJECT_ID('[dbo].[_SecurityUsers_GetUserList]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityUsers_GetUserList];
EXEC('CREATE PROCEDURE [dbo].[_SecurityUsers_GetUserList]
AS
SET NOCOUNT ON
SELECT ISNULL(SecurityUsers_UserName, '''') AS SecurityUsers_UserName FROM [dbo].[SecurityUsers] ORDER BY SecurityUsers_UserName');

IF OBJECT_ID('[dbo].[_SecurityUsers_GetUserListItems]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityUsers_GetUserListItems];
EXEC('CREATE PROCEDURE [dbo].[_SecurityUsers_GetUserListItems]
AS
SET NOCOUNT ON
SELECT SecurityUsers_ID, ISNULL(SecurityUsers_FirstName, '''') AS SecurityUsers_FirstName, ISNULL(SecurityUsers_LastName, '''') AS SecurityUsers_LastName,
    ISNULL(SecurityUsers_UserName, '''') AS SecurityUsers_UserName, ISNULL(SecurityUsers_Notes, '''') AS SecurityUsers_Notes
FROM [dbo].[SecurityUsers] ORDER BY SecurityUsers_UserName');

IF OBJECT_ID('[dbo].[_SecurityUsers_LockOut]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityUsers_LockOut];
EXEC('CREATE PROCEDURE [dbo].[_SecurityUsers_LockOut] @Date datetime, @UserName varchar(50)
AS
SET NOCOUNT ON
UPDATE [dbo].[SecurityUsers] SET SecurityUsers_LockoutStart = @Date WHERE SecurityUsers_UserName = @UserName');

-- Returns 1 when no more than one user has this stored password, else 0.
IF OBJECT_ID('[dbo].[SecurityUsersIsPasswordUnique]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[SecurityUsersIsPasswordUnique];
EXEC('CREATE PROCEDURE [dbo].[SecurityUsersIsPasswordUnique] @EncryptedPassword varchar(350)
AS
SET NOCOUNT ON
IF (SELECT COUNT(*) FROM [dbo].[SecurityUsers] WHERE SecurityUsers_Password = @EncryptedPassword) > 1
    RETURN 0
RETURN 1');

IF OBJECT_ID('[dbo].[usp_InsertSecurityRole]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_InsertSecurityRole];
EXEC('CREATE PROCEDURE [dbo].[usp_InsertSecurityRole] @SecurityRoles_Name varchar(50), @SecurityRoles_Authorization varchar(800),
    @SecurityRoles_Application varchar(20), @SecurityRoles_Description varchar(500), @SecurityRoles_ID int OUTPUT
AS
SET NOCOUNT ON
INSERT INTO [dbo].[SecurityRoles] (SecurityRoles_Name, SecurityRoles_Authorization, SecurityRoles_Application, SecurityRoles_Description)
VALUES (@SecurityRoles_Name, @SecurityRoles_Authorization, @SecurityRoles_Application, @SecurityRoles_Description)
SET @SecurityRoles_ID = SCOPE_IDENTITY()');

IF OBJECT_ID('[dbo].[usp_UpdateSecurityRole]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_UpdateSecurityRole];
EXEC('CREATE PROCEDURE [dbo].[usp_UpdateSecurityRole] @SecurityRoles_ID int, @SecurityRoles_Name varchar(50),
    @SecurityRoles_Authorization varchar(800), @SecurityRoles_Application varchar(20), @SecurityRoles_Description varchar(500)
AS
SET NOCOUNT ON
UPDATE [dbo].[SecurityRoles] SET SecurityRoles_Name = @SecurityRoles_Name, SecurityRoles_Authorization = @SecurityRoles_Authorization,
    SecurityRoles_Application = @SecurityRoles_Application, SecurityRoles_Description = @SecurityRoles_Description
WHERE SecurityRoles_ID = @SecurityRoles_ID');

IF OBJECT_ID('[dbo].[usp_SelectSecurityRolesAll]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_SelectSecurityRolesAll];
EXEC('CREATE PROCEDURE [dbo].[usp_SelectSecurityRolesAll] @SecurityRoles_Application varchar(20)
AS
SET NOCOUNT ON
SELECT SecurityRoles_ID, SecurityRoles_Name, SecurityRoles_Authorization, SecurityRoles_Application, SecurityRoles_Description
FROM [dbo].[SecurityRoles] WHERE ISNULL(SecurityRoles_Application, '''') = ISNULL(@SecurityRoles_Application, '''')
ORDER BY SecurityRoles_Name');

IF OBJECT_ID('[dbo].[usp_SelectSecurityRolesBySecurityRoles_Name]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_SelectSecurityRolesBySecurityRoles_Name];
EXEC('CREATE PROCEDURE [dbo].[usp_SelectSecurityRolesBySecurityRoles_Name] @SecurityRoles_Name varchar(50), @SecurityRoles_Application varchar(20)
AS
SET NOCOUNT ON
SELECT SecurityRoles_ID, SecurityRoles_Name, SecurityRoles_Authorization, SecurityRoles_Application, SecurityRoles_Description
FROM [dbo].[SecurityRoles]
WHERE SecurityRoles_Name = @SecurityRoles_Name AND ISNULL(SecurityRoles_Application, '''') = ISNULL(@SecurityRoles_Application, '''')');

IF OBJECT_ID('[dbo].[usp_DeleteSecurityRoleByName]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_DeleteSecurityRoleByName];
EXEC('CREATE PROCEDURE [dbo].[usp_DeleteSecurityRoleByName] @SecurityRoles_Name varchar(50), @SecurityRoles_Application varchar(20)
AS
SET NOCOUNT ON
DELETE FROM [dbo].[SecurityUserRoles] WHERE SecurityUserRoles_RoleID IN (SELECT SecurityRoles_ID FROM [dbo].[SecurityRoles]
    WHERE SecurityRoles_Name = @SecurityRoles_Name AND ISNULL(SecurityRoles_Application, '''') = ISNULL(@SecurityRoles_Application, ''''))
DELETE FROM [dbo].[SecurityRoles]
WHERE SecurityRoles_Name = @SecurityRoles_Name AND ISNULL(SecurityRoles_Application, '''') = ISNULL(@SecurityRoles_Application, '''')');

IF OBJECT_ID('[dbo].[usp_InsertSecurityUserRole]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_InsertSecurityUserRole];
EXEC('CREATE PROCEDURE [dbo].[usp_InsertSecurityUserRole] @SecurityUserRoles_UserID int, @SecurityUserRoles_RoleID int,
    @SecurityUserRoles_ID int OUTPUT
AS
SET NOCOUNT ON
INSERT INTO [dbo].[SecurityUserRoles] (SecurityUserRoles_UserID, SecurityUserRoles_RoleID)
VALUES (@SecurityUserRoles_UserID, @SecurityUserRoles_RoleID)
SET @SecurityUserRoles_ID = SCOPE_IDENTITY()');

IF OBJECT_ID('[dbo].[usp_DeleteSecurityUserRolesByUser]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_DeleteSecurityUserRolesByUser];
EXEC('CREATE PROCEDURE [dbo].[usp_DeleteSecurityUserRolesByUser] @SecurityUserRoles_UserID int
AS
SET NOCOUNT ON
DELETE FROM [dbo].[SecurityUserRoles] WHERE SecurityUserRoles_UserID = @SecurityUserRoles_UserID');

IF OBJECT_ID('[dbo].[_SecurityUserRoles_GetUserRoles]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[_SecurityUserRoles_GetUserRoles];
EXEC('CREATE PROCEDURE [dbo].[_SecurityUserRoles_GetUserRoles] @UserID int
AS
SET NOCOUNT ON
SELECT r.SecurityRoles_ID, r.SecurityRoles_Name, r.SecurityRoles_Authorization, r.SecurityRoles_Application, r.SecurityRoles_Description
FROM [dbo].[SecurityRoles] r INNER JOIN [dbo].[SecurityUserRoles] ur ON ur.SecurityUserRoles_RoleID = r.SecurityRoles_ID
WHERE ur.SecurityUserRoles_UserID = @UserID
ORDER BY r.SecurityRoles_Name');

IF OBJECT_ID('[dbo].[usp_SelectSecurityPoliciesAll]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_SelectSecurityPoliciesAll];
EXEC('CREATE PROCEDURE [dbo].[usp_SelectSecurityPoliciesAll]
AS
SET NOCOUNT ON
SELECT SecurityPolicies_ID, SecurityPolicies_Key, SecurityPolicies_Value FROM [dbo].[SecurityPolicies] ORDER BY SecurityPolicies_Key');

IF OBJECT_ID('[dbo].[usp_SaveSecurityPolicy]', 'P') IS NOT NULL DROP PROCEDURE [dbo].[usp_SaveSecurityPolicy];
EXEC('CREATE PROCEDURE [dbo].[usp_SaveSecurityPolicy] @SecurityPolicies_Key int, @SecurityPolicies_Value varchar(255)
AS
SET NOCOUNT ON
IF EXISTS (SELECT * FROM [dbo].[SecurityPolicies] WHERE SecurityPolicies_Key = @SecurityPolicies_Key)
    UPDATE [dbo].[SecurityPolicies] SET SecurityPolicies_Value = @SecurityPolicies_Value WHERE SecurityPolicies_Key = @SecurityPolicies_Key
ELSE
    INSERT INTO [dbo].[SecurityPolicies] (SecurityPolicies_Key, SecurityPolicies_Value) VALUES (@SecurityPolicies_Key, @SecurityPolicies_Value)');
