-- The database: what the login pages read and write. Text compares as SQL Server's default collation does.
CREATE TABLE SystemSettings (
    BuildNo TEXT NOT NULL,
    PageTitle TEXT NOT NULL,
    DialogTitle TEXT NOT NULL,
    DialogLogoFileName TEXT NOT NULL DEFAULT '',
    BackgroundFileName TEXT NOT NULL DEFAULT '',
    LoginBaseColor TEXT NOT NULL,
    LoginDialogTitleBaseColor TEXT NOT NULL,
    AuthenticateUsingOption INTEGER NOT NULL,
    ShowDomainsLoginScreens BIT NOT NULL,
    BruteForceAttempts INTEGER NOT NULL,
    AutoPopManualUserID BIT NOT NULL,
    AuthDisableADUserID BIT NOT NULL,
    SafeNetUsernameAutoPop BIT NOT NULL,
    SafeNetUsernameReadOnly BIT NOT NULL,
    PauseADLoginError INTEGER NOT NULL,
    DisableFormsPasswordResets BIT NOT NULL,
    MaintenanceMode BIT NOT NULL DEFAULT 0
);

CREATE TABLE ADDomains (
    ADDomainID INTEGER PRIMARY KEY,
    ADDomainNetBIOS TEXT NOT NULL COLLATE NOCASE,
    ADDomainLDAP TEXT NOT NULL,
    FQDN TEXT NOT NULL,
    LDAP BIT NOT NULL DEFAULT 1,          -- 0: LDAPS on port 636
    DefaultDomain BIT NOT NULL DEFAULT 0
);

-- Domain users (DOMAIN\user) and local login accounts (Password: SHA-256 of the password, in hex).
CREATE TABLE Users (
    UserID TEXT PRIMARY KEY COLLATE NOCASE,
    UserPrincipalName TEXT NOT NULL DEFAULT '' COLLATE NOCASE,
    LocalLoginAccount BIT NOT NULL DEFAULT 0,
    Password TEXT NOT NULL DEFAULT '',
    SafeNetUserName TEXT NOT NULL DEFAULT '',
    LastLoginDate DATETIME,
    FormsPassReset TEXT NOT NULL DEFAULT '',   -- the date the password must be changed by, or ''
    ResetPasswordFirstLogon BIT NOT NULL DEFAULT 0
);

CREATE TABLE Auditing (
    AuditingID INTEGER PRIMARY KEY,
    DateTime DATETIME NOT NULL,
    ActivityType TEXT NOT NULL,
    Description TEXT NOT NULL,
    UserID TEXT,
    IPAddress TEXT,
    PasswordListID INTEGER NOT NULL DEFAULT 0,
    PasswordID INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE DebugInfo (
    DebugInfoID INTEGER PRIMARY KEY,
    DateTime DATETIME NOT NULL,
    ErrorType TEXT NOT NULL,
    ErrorMessage TEXT NOT NULL,
    ErrorLevel TEXT NOT NULL,
    UserID TEXT
);
