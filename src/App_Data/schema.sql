-- The launch page's tables; safe to run twice.
CREATE TABLE IF NOT EXISTS Hosts (
    HostID serial PRIMARY KEY,
    HostName text NOT NULL,
    HostTitle text,
    HostType text,
    OperatingSystem text,
    RemoteConnectionType text,
    RemoteConnectionPortNumber integer,
    RemoteConnectionParameters text
);
CREATE TABLE IF NOT EXISTS PasswordLists (
    PasswordListID serial PRIMARY KEY,
    PasswordList text NOT NULL,
    TreePath text NOT NULL
);
-- Local account credentials, each tied to a host and held in a password list.
CREATE TABLE IF NOT EXISTS Passwords (
    PasswordID serial PRIMARY KEY,
    PasswordListID integer NOT NULL REFERENCES PasswordLists,
    HostID integer NOT NULL REFERENCES Hosts,
    UserName text NOT NULL,
    LaunchURL text
);
CREATE TABLE IF NOT EXISTS AuditingHosts (
    AuditID serial PRIMARY KEY,
    DateTime timestamp NOT NULL,
    ActivityType text NOT NULL,
    Description text NOT NULL,
    PasswordListID integer,
    PasswordID integer,
    HostID integer
);
CREATE TABLE IF NOT EXISTS SessionRecordings (
    SessionRecordingID serial PRIMARY KEY,
    HostName text,
    UserID text,
    UserName text,
    RemoteConnectionType text,
    SiteID text,
    StartTime timestamp NOT NULL
);
