-- The library's own database (DSN [Database] GSDControl= of ini\GSDControl.ini): the working copy is
-- <GPath>\DB\GSDControl.MDB and the model copy <G7Path>\MODELDB\GSDControl.mdb. SQLite stands in for Access.

CREATE TABLE Config (
    UseBarCode BOOLEAN NOT NULL DEFAULT 0,
    SD370ApplicationId SMALLINT NOT NULL DEFAULT 0,
    ReadOnlyCoder BOOLEAN NOT NULL DEFAULT 0,
    RegionId INTEGER NOT NULL DEFAULT 0,
    OccSeasonUnique INTEGER NOT NULL DEFAULT 0,
    OccSeasonAuto BOOLEAN NOT NULL DEFAULT -1,
    SqlPassword TEXT,
    BlockingDAZ INTEGER,
    SecureMode INTEGER NOT NULL DEFAULT 0,
    HandshakeFlags INTEGER NOT NULL DEFAULT 0
);
INSERT INTO Config DEFAULT VALUES;

CREATE TABLE ACSkiCompany (
    SDCompanyCode INTEGER NOT NULL,
    GCompanyCode TEXT PRIMARY KEY,
    MoreInfoPhotoControl_Code TEXT,
    MoreInfoPhotoControl_CompanyCode TEXT,
    WebServerName TEXT,
    DAZServer TEXT,
    DAZDatabase TEXT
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

CREATE TABLE ACSkiPool (
    CompanyCode TEXT,
    SDDomainOrg SMALLINT NOT NULL,
    SDDomainEmit SMALLINT NOT NULL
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
    SDHourPeriod INTEGER NOT NULL
);

CREATE TABLE ACSkiCustomerTypeLink (
    InternalRef DOUBLE PRIMARY KEY,
    ACSkiCustomerType_SDInternalRef INTEGER NOT NULL,
    GContractCustomer_Code TEXT,
    GContractCustomer_CompanyCode TEXT,
    GPriceGroup_Code TEXT,
    GPriceGroup_CompanyCode TEXT,
    GProductType_Code TEXT,
    GProductType_CompanyCode TEXT,
    GCustomerType_Code TEXT,
    GCustomerType_CompanyCode TEXT,
    GMoreInfo_Code TEXT,
    GMoreInfo_CompanyCode TEXT,
    GMoreInfo_Value TEXT
);

CREATE TABLE ACSkiValidityLink (
    InternalRef DOUBLE PRIMARY KEY,
    ACSkiValidity_SDInternalRef INTEGER NOT NULL,
    GUnit_Code TEXT,
    GUnit_CompanyCode TEXT,
    GUsage SMALLINT NOT NULL,
    GProductType_Code TEXT,
    GProductType_CompanyCode TEXT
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
    SDEndValidity INTEGER NOT NULL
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
    SDEndValidity INTEGER NOT NULL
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

CREATE TABLE ACSkiTicketCodeTemposki (
    SDInternalRef INTEGER PRIMARY KEY,
    GHourValue DOUBLE,
    GMinAmount DOUBLE
);

CREATE TABLE ACSkiTicketCodeStandard (
    SDInternalRef INTEGER PRIMARY KEY,
    CodeType INTEGER,
    NoExpandable BOOLEAN,
    CheckCustomerCategory BOOLEAN,
    CheckValidity BOOLEAN,
    CheckNotValidTicket BOOLEAN,
    KeepOriginalTicketCode BOOLEAN,
    EndValidity INTEGER,
    CreditType INTEGER,
    CreditRatio DOUBLE,
    DeleteIfEmpty BOOLEAN
);

CREATE TABLE ACSkiBarCode (
    GPrinterType INTEGER NOT NULL,
    GPaperSource INTEGER NOT NULL,
    GXPos SMALLINT NOT NULL,
    GYPos SMALLINT NOT NULL,
    GXDim SMALLINT NOT NULL,
    GYDim SMALLINT NOT NULL,
    GWritingDirection SMALLINT NOT NULL,
    GStyle INTEGER NOT NULL,
    PRIMARY KEY (GPrinterType, GPaperSource)
);

CREATE TABLE ACSkiSupportedChipType (
    ChipId INTEGER NOT NULL,
    ChipName TEXT,
    SDDomain SMALLINT NOT NULL
);

CREATE TABLE SupportedChipType (
    CompanyCode TEXT NOT NULL,
    ChipType INTEGER NOT NULL
);

CREATE TABLE Entry10 (
    readRightNumber INTEGER NOT NULL,
    readLeftNumber INTEGER NOT NULL,
    During INTEGER NOT NULL,
    encodeRightNumber INTEGER NOT NULL,
    encodeLeftNumber INTEGER NOT NULL
);

CREATE TABLE SD550_Company (
    G7CompanyCode TEXT PRIMARY KEY,
    SD550Authorization TEXT
);

CREATE TABLE TechnoCompanyCashDesk (
    G7CompanyCode TEXT NOT NULL,
    G7CashDeskCode TEXT NOT NULL,
    TechnoCompanyCode INTEGER NOT NULL,
    TechnoCashDeskCode INTEGER NOT NULL
);

CREATE TABLE TechnoSeason (
    G7CompanyCode TEXT PRIMARY KEY,
    StartSeasonNL300 DATETIME NOT NULL,
    StartSeasonNL500 DATETIME NOT NULL
);

CREATE TABLE TechnoTicket (
    G7CompanyCode TEXT NOT NULL,
    G7TicketCode TEXT NOT NULL,
    TechnoC SMALLINT NOT NULL,
    TechnoHHH SMALLINT NOT NULL,
    TechnoN SMALLINT NOT NULL
);

CREATE TABLE TechnoValidity (
    G7Validity TEXT PRIMARY KEY,
    TechnoValidity SMALLINT NOT NULL
);

CREATE TABLE TechnoPosition (
    BCType TEXT PRIMARY KEY,
    XPos SMALLINT NOT NULL,
    YPos SMALLINT NOT NULL,
    XDim SMALLINT NOT NULL,
    YDim SMALLINT NOT NULL,
    WritingDirection SMALLINT NOT NULL
);
