-- Schema of the DraleLia database (T-SQL, plain enough for SQL Server and the stand-in in stubs/SqlServer).
-- Columns follow the field definitions of the row classes (WASRequests, WASActivations, ...).

CREATE TABLE tblWASRequest (
    idWASRequest int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Projectname nvarchar(50) NULL,
    LicenceID nvarchar(255) NULL,
    eMail nvarchar(255) NULL,
    TheKey nvarchar(255) NULL,
    FileVersion int NULL,
    FileDate datetime NULL,
    LPVersion nvarchar(50) NULL,
    Customername nvarchar(255) NULL,
    OEMname nvarchar(255) NULL,
    RunNo int NULL,
    ModuleID nvarchar(50) NULL,
    IPAddress nvarchar(50) NULL,
    RequestTime datetime NULL,
    Ticket nvarchar(255) NULL,
    Requesttype int NULL,
    Result int NULL,
    Hostname nvarchar(255) NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblWASActivation (
    idWASActivation int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Projectname nvarchar(50) NULL,
    ModuleID nvarchar(50) NULL,
    Keytype int NULL,
    Entrykey nvarchar(255) NULL,
    IsLocked bit NULL,
    Tries int NULL,
    MaxTries int NULL,
    CheckLicenceDays int NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblHistory (
    idHistory int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    idxWASRequest int NULL,
    idxWASActivation int NULL,
    Active int NULL,
    Try int NULL,
    Result int NULL,
    NextCheckLicence datetime NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblInstcode (
    idInstcode int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    idxWASRequest int NULL,
    Code int NULL,
    Instcode nvarchar(50) NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblToAcknowledge (
    idToAcknowledge int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    idxWASRequest int NOT NULL,
    idxWASActivation int NOT NULL,
    idxHistory int NOT NULL,
    AckType int NOT NULL,
    Ticket nvarchar(255) NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblAnswer (
    idAnswer int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    idxWASRequest int NOT NULL,
    Sentkey nvarchar(255) NULL,
    Keytype int NULL,
    IsAcknowledged bit NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblCustomerInfo (
    idCustomerInfo int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    idxWASActivation int NULL,
    CompanyName nvarchar(250) NULL,
    FirstName nvarchar(250) NULL,
    LastName nvarchar(250) NULL,
    Salutation nvarchar(250) NULL,
    AcademicTitle nvarchar(250) NULL,
    JobTitle nvarchar(250) NULL,
    StreetAddress1 nvarchar(250) NULL,
    StreetAddress2 nvarchar(250) NULL,
    ZIP nvarchar(250) NULL,
    City nvarchar(250) NULL,
    State nvarchar(250) NULL,
    Country nvarchar(250) NULL,
    Phone1 nvarchar(250) NULL,
    Phone2 nvarchar(250) NULL,
    eMail nvarchar(250) NULL,
    Language nvarchar(250) NULL,
    WebAddress nvarchar(250) NULL,
    Newsletter1 bit NULL,
    Newsletter2 bit NULL,
    Newsletter3 bit NULL,
    Newsletter4 bit NULL,
    Customer1 nvarchar(250) NULL,
    Customer2 nvarchar(250) NULL,
    EntryKey nvarchar(255) NULL,
    Projectname nvarchar(50) NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblBlacklist (
    idBlacklist int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Projectname nvarchar(255) NULL,
    Condition nvarchar(255) NULL,
    Created datetime NULL,
    CreatedBy nvarchar(40) NULL,
    Modified datetime NULL,
    ModifiedBy nvarchar(40) NULL
)
GO
CREATE TABLE tblVersion (
    VersionNo int NOT NULL
)
GO
INSERT INTO tblVersion (VersionNo) VALUES (20500)
GO
-- options of the reports (2: Parcours, 3: Spruch)
CREATE TABLE optionen (
    optionnr int NOT NULL PRIMARY KEY,
    Inhalt nvarchar(max) NULL
)
GO
-- reports of the admin page: folders (Folder = 1) and the reports in them (Parent)
CREATE TABLE web_report (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Bezeichnung nvarchar(100) NULL,
    Parent int NULL,
    Folder bit NOT NULL,
    SQL nvarchar(max) NULL,
    SQLType nvarchar(10) NULL,
    Reportdatei nvarchar(255) NULL,
    Dokumentnr int NULL
)
GO
-- listed queries of DiverseAbfragen.aspx
CREATE TABLE web_abfragen (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Bezeichnung nvarchar(100) NULL,
    Abfrage nvarchar(max) NULL
)
GO
-- texts of Text_Neuanmeldung.aspx, one per choice
CREATE TABLE web_text (
    Auswahl nvarchar(50) NOT NULL PRIMARY KEY,
    Inhalt nvarchar(max) NULL
)
GO
