-- Stand-in for the cash desk's own (G7) data that the GData and GDevice stand-ins read: G7.db under G7Path.
CREATE TABLE Company (
    Code TEXT PRIMARY KEY,
    ConfigCode TEXT
);
-- Options a company is allowed, such as SCDCompany, SHS2Config, SDTAControl, SCDOcc.
CREATE TABLE CompanyOption (
    CompanyCode TEXT NOT NULL,
    OptionCode TEXT NOT NULL
);
CREATE TABLE Season (
    StartDate DATETIME NOT NULL,
    EndDate DATETIME NOT NULL
);
-- Tickets (products) by company, product code and usage.
CREATE TABLE Ticket (
    CompanyCode TEXT NOT NULL,
    Code TEXT NOT NULL,
    Usage SMALLINT NOT NULL,
    CustomerType_Code TEXT,
    CustomerType_CompanyCode TEXT,
    Unit_Code TEXT,
    Unit_CompanyCode TEXT,
    ProductType_Code TEXT,
    ProductType_CompanyCode TEXT
);
CREATE TABLE Printer (
    Code TEXT PRIMARY KEY,
    PrinterType INTEGER NOT NULL
);
CREATE TABLE DefaultChipType (
    ChipType INTEGER NOT NULL
);
-- A company's handshake (HS2) settings: TransmitType 1 = TCP socket to ServerName:ServerPort, 2 = the folder Directory.
CREATE TABLE HS2Config (
    CompanyCode TEXT PRIMARY KEY,
    TransmitType INTEGER NOT NULL,
    ServerName TEXT,
    ServerPort INTEGER,
    Directory TEXT
);
