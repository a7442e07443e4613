-- The database that the Verification Policies page reads, in its plainest form.
CREATE TABLE PR_VerificationPolicies (VerificationPolicyID INTEGER PRIMARY KEY, PolicyName NVARCHAR(200) NOT NULL, PolicyDescription NVARCHAR(1000),
    Email1Subject NVARCHAR(200), Email1Body NVARCHAR(4000), Email2Subject NVARCHAR(200), Email2Body NVARCHAR(4000), Email3Subject NVARCHAR(200), Email3Body NVARCHAR(4000));
-- A user (UserID), a security group (SecurityGroupID), or all users (UserID '0' and SecurityGroupID 0) that a policy applies to.
CREATE TABLE PR_VerificationPoliciesACL (VerificationPolicyID INTEGER NOT NULL, UserID NVARCHAR(100) NOT NULL DEFAULT '', SecurityGroupID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE PR_UserAccounts (UserID NVARCHAR(100) PRIMARY KEY, FirstName NVARCHAR(100), Surname NVARCHAR(100), EmailAddress NVARCHAR(200),
    Enrolled BIT NOT NULL DEFAULT 0, Email1Sent BIT NOT NULL DEFAULT 0, Email2Sent BIT NOT NULL DEFAULT 0, Email3Sent BIT NOT NULL DEFAULT 0);
CREATE TABLE PR_SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName NVARCHAR(200) NOT NULL);
CREATE TABLE PR_SecurityGroupMembers (SecurityGroupID INTEGER NOT NULL, UserID NVARCHAR(100) NOT NULL);
CREATE TABLE SecurityAdminRoles (UserID NVARCHAR(100) NOT NULL, Role NVARCHAR(100) NOT NULL);
CREATE TABLE GridSettings (UserID NVARCHAR(100), GridName NVARCHAR(100), ScreenResolution NVARCHAR(20), GridValue NVARCHAR(20));
CREATE TABLE SystemSettings (BaseColor NVARCHAR(20) NOT NULL);
INSERT INTO SystemSettings (BaseColor) VALUES ('#0072C6');
