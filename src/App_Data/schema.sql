-- The tables that the User Account Management page uses. No data rows: no licence row ever.
ALTER DATABASE CHARACTER SET utf8mb4;

CREATE TABLE Licenses (
    LicenseType VARCHAR(100) NOT NULL PRIMARY KEY,
    NoLicenses INT NOT NULL
);

CREATE TABLE SecurityAdminRoles (
    UserID VARCHAR(255) NOT NULL,
    RoleName VARCHAR(100) NOT NULL,
    PRIMARY KEY (UserID, RoleName)
);

CREATE TABLE GridSettings (
    UserID VARCHAR(255) NOT NULL,
    GridName VARCHAR(100) NOT NULL,
    ScreenResolution VARCHAR(50) NOT NULL,
    PageSize INT NOT NULL,
    PRIMARY KEY (UserID, GridName, ScreenResolution)
);

CREATE TABLE DebugInfo (
    DebugInfoID INT AUTO_INCREMENT PRIMARY KEY,
    DebugDate DATETIME NOT NULL,
    Category VARCHAR(100) NOT NULL,
    Message TEXT NOT NULL,
    Level VARCHAR(50) NOT NULL
);

CREATE TABLE PasswordResetPortalUsers (
    UserID VARCHAR(255) NOT NULL PRIMARY KEY,
    FirstName VARCHAR(100) NOT NULL DEFAULT '',
    Surname VARCHAR(100) NOT NULL DEFAULT '',
    EmailAddress VARCHAR(255) NOT NULL DEFAULT '',
    Enrolled BOOLEAN NOT NULL DEFAULT FALSE,
    EnrollmentExpired BOOLEAN NOT NULL DEFAULT FALSE,
    LastEnrollmentReminderEmail DATETIME NULL,
    LastLogin DATETIME NULL,
    LogonCount INT NOT NULL DEFAULT 0,
    SID VARCHAR(255) NOT NULL DEFAULT ''
);

CREATE TABLE VerificationPolicies (
    VerificationPolicyID INT AUTO_INCREMENT PRIMARY KEY,
    PolicyName VARCHAR(100) NOT NULL,
    EnrollmentEmail1Subject VARCHAR(255) NOT NULL DEFAULT '',
    EnrollmentEmail1Body TEXT NOT NULL,
    EnrollmentEmail2Subject VARCHAR(255) NOT NULL DEFAULT '',
    EnrollmentEmail2Body TEXT NOT NULL,
    EnrollmentEmail3Subject VARCHAR(255) NOT NULL DEFAULT '',
    EnrollmentEmail3Body TEXT NOT NULL
);

CREATE TABLE VerificationPolicyUsers (
    VerificationPolicyID INT NOT NULL,
    UserID VARCHAR(255) NOT NULL,
    PRIMARY KEY (VerificationPolicyID, UserID)
);
