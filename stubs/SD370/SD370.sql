-- Stand-in for the SD370 central database (SQL Server) that a site's cash desks and gates share: the tables
-- and columns GMSD370 and GGSD370 read or write. Where the library's own database holds the same thing, the
-- table and column names are those of src/DB/GSDControl.sql.

-- Cash desks: GGR the group (grnr) with its label grbz, GKI the cash desk of the group with its number kanr,
-- its OCC workstation, its domain and its type (SD370CashDeskTypeEnum).
CREATE TABLE GGR (
    grnr INTEGER PRIMARY KEY,
    grbz VARCHAR(40)
);

CREATE TABLE GKI (
    grnr INTEGER PRIMARY KEY,
    kanr INTEGER NOT NULL,
    WorkstationId INTEGER NOT NULL,
    SDDomainCode SMALLINT NOT NULL,
    CashDeskType INTEGER NOT NULL DEFAULT 0
);

-- The RSA keys of OCC coding per region and workstation; KeyType is OccKeyType (1 public, 2 private).
CREATE TABLE OccKey (
    RegionId INTEGER NOT NULL,
    WorkstationId INTEGER NOT NULL,
    KeyType INTEGER NOT NULL,
    KeyValue TEXT NOT NULL,
    PRIMARY KEY (RegionId, WorkstationId, KeyType)
);

CREATE TABLE ACSkiDomain (
    SDDomainCode SMALLINT PRIMARY KEY,
    SDCompanyID SMALLINT NOT NULL,
    SDLabel TEXT,
    RegionId INTEGER,
    UsageDomain INTEGER
);

CREATE TABLE ACSkiDomainLinks (
    SDDomainCodeParent SMALLINT NOT NULL,
    SDDomainCodeChild SMALLINT NOT NULL
);

CREATE TABLE ACSkiSection (
    SDCode INTEGER PRIMARY KEY,
    SDLabel TEXT
);

CREATE TABLE ACSkiPeriodGroup (
    SDInternalRef INTEGER PRIMARY KEY,
    SDDomainCode SMALLINT NOT NULL,
    SDLabel TEXT
);

CREATE TABLE ACSkiCustomerType (
    SDInternalRef INTEGER PRIMARY KEY,
    SDDomainCode SMALLINT NOT NULL,
    SDCode TEXT,
    SDRightCode INTEGER NOT NULL,
    SDLabel TEXT,
    UserType INTEGER
);

CREATE TABLE ACSkiValidity (
    SDInternalRef INTEGER PRIMARY KEY,
    SDDomainCode SMALLINT NOT NULL,
    SDCode TEXT,
    SDCodeBis TEXT,
    SDLeftCode INTEGER NOT NULL,
    SDLabel TEXT,
    SDLawControl INTEGER NOT NULL,
    SDDeposit INTEGER NOT NULL,
    SDHourPeriod INTEGER NOT NULL,
    SDTempo INTEGER NOT NULL DEFAULT -1
);

CREATE TABLE ACSkiTimeCredit (
    ACSkiValidity_SDInternalRef INTEGER PRIMARY KEY,
    SDRefUnit INTEGER NOT NULL,
    SDNumberOfUnit INTEGER NOT NULL,
    GDailyInvoicingRate DOUBLE
);

CREATE TABLE ACSkiNoConsecutiveTimeCredit (
    ACSkiValidity_SDInternalRef INTEGER PRIMARY KEY,
    SDRefUnit INTEGER NOT NULL,
    SDNumberOfUnit INTEGER NOT NULL,
    SDTotalNumberOfUnit INTEGER NOT NULL,
    SDHourByDay SMALLINT,
    SDEndValidity INTEGER NOT NULL,
    GDailyInvoicingRate DOUBLE
);

CREATE TABLE ACSkiPointCredit (
    ACSkiValidity_SDInternalRef INTEGER PRIMARY KEY,
    SDRefUnit INTEGER NOT NULL,
    SDNumberOfUnit INTEGER NOT NULL,
    SDNumberOfPoint INTEGER NOT NULL,
    SDEndValidity INTEGER NOT NULL,
    SDOverhaul INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE ACSkiHourCredit (
    ACSkiValidity_SDInternalRef INTEGER PRIMARY KEY,
    SDRefUnit INTEGER NOT NULL,
    SDNumberOfUnit INTEGER NOT NULL,
    SDNumberOfHour INTEGER NOT NULL
);

CREATE TABLE ACSkiSectionCredit (
    ACSkiValidity_SDInternalRef INTEGER PRIMARY KEY,
    SDRefUnit INTEGER NOT NULL,
    SDNumberOfUnit INTEGER NOT NULL,
    SDSection1 SMALLINT, SDSection2 SMALLINT, SDSection3 SMALLINT, SDSection4 SMALLINT,
    SDSection5 SMALLINT, SDSection6 SMALLINT, SDSection7 SMALLINT,
    SDNumSection1 INTEGER, SDNumSection2 INTEGER, SDNumSection3 INTEGER, SDNumSection4 INTEGER,
    SDNumSection5 INTEGER, SDNumSection6 INTEGER, SDNumSection7 INTEGER,
    SDEndValidity INTEGER NOT NULL,
    SDUntilValidity INTEGER NOT NULL
);

CREATE TABLE ACSkiMultiCredit (
    ACSkiValidity_SDInternalRef INTEGER PRIMARY KEY,
    SDRefUnit INTEGER NOT NULL,
    SDNumberOfUnit INTEGER NOT NULL,
    SDNumZoneExtension INTEGER NOT NULL,
    SDLen1 INTEGER, SDLen2 INTEGER, SDLen3 INTEGER, SDLen4 INTEGER, SDLen5 INTEGER,
    SDPool1 INTEGER, SDPool2 INTEGER, SDPool3 INTEGER, SDPool4 INTEGER, SDPool5 INTEGER,
    SDDays1 INTEGER, SDDays2 INTEGER, SDDays3 INTEGER, SDDays4 INTEGER, SDDays5 INTEGER,
    SDInitDays1 INTEGER, SDInitDays2 INTEGER, SDInitDays3 INTEGER, SDInitDays4 INTEGER, SDInitDays5 INTEGER,
    SDEndValidity INTEGER NOT NULL,
    SDUntilValidity INTEGER NOT NULL,
    GDailyInvoicingRate DOUBLE
);

CREATE TABLE ACSkiFreeTimeCredit (
    ACSkiValidity_SDInternalRef INTEGER PRIMARY KEY,
    SDRefUnit INTEGER NOT NULL,
    SDNumberOfUnit INTEGER NOT NULL,
    SDInsuranceCredit INTEGER NOT NULL,
    SDWithInsurance INTEGER NOT NULL,
    SDEndValidity INTEGER NOT NULL,
    SDOverhaul INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE ACSkiTicket (
    SDInternalRef INTEGER PRIMARY KEY,
    ACSkiCustomerType_SDInternalRef INTEGER NOT NULL,
    ACSkiValidity_SDInternalRef INTEGER NOT NULL,
    SDEmiterDomain SMALLINT NOT NULL,
    GCodeType INTEGER NOT NULL,
    ACSkiPeriodGroup_SDInternalRef INTEGER,
    TicketId INTEGER,
    DepotTicketId INTEGER,
    RestrictionId INTEGER
);

CREATE TABLE ACSkiTicketCodeFreetime (
    SDInternalRef INTEGER PRIMARY KEY,
    SDPointCredit INTEGER
);

-- One row per block of a keycard (chip id and serial number); a block is in force until its SDEndDate,
-- or for good while SDEndDate is NULL.
CREATE TABLE ACSkiBlockKeycard (
    SDInternalRef INTEGER PRIMARY KEY,
    SDCurrentCode INTEGER NOT NULL,
    SDChid SMALLINT NOT NULL,
    SDSerialNumber TEXT NOT NULL,
    SDBlockDate DATETIME,
    SDBlockLabel TEXT,
    SDEndDate DATETIME
);
