-- The snapshot database: the copies of the production floor's tables that DataSnapshotManager
-- refreshes (the settings' SnapshotTableNames). T-SQL in the subset SQLite also runs.
CREATE TABLE MasterTable (
    MasterId INT NOT NULL PRIMARY KEY,
    Name NVARCHAR(100) NULL
)
GO
CREATE TABLE MasterTableXRef (
    MasterId INT NOT NULL,
    XRefId INT NOT NULL,
    Name NVARCHAR(100) NULL
)
GO
CREATE TABLE PaintedItemStructure (
    ItemBase NVARCHAR(50) NOT NULL,
    ComponentItemBase NVARCHAR(50) NOT NULL,
    Quantity INT NULL
)
GO
CREATE TABLE RFIDItemBase (
    ItemBase NVARCHAR(50) NOT NULL PRIMARY KEY,
    Description NVARCHAR(255) NULL,
    Length DECIMAL(10,3) NULL,
    Width DECIMAL(10,3) NULL,
    Thickness DECIMAL(10,3) NULL,
    Species NVARCHAR(50) NULL,
    SpeciesCharacteristic NVARCHAR(50) NULL,
    ExteriorColor NVARCHAR(50) NULL,
    FinishingCharacteristic NVARCHAR(50) NULL,
    Style NVARCHAR(50) NULL,
    InsertProfile NVARCHAR(50) NULL,
    InsertCharacteristic NVARCHAR(50) NULL,
    InsertLength DECIMAL(10,3) NULL,
    InsertWidth DECIMAL(10,3) NULL,
    InsertThickness DECIMAL(10,3) NULL,
    ProductGroup NVARCHAR(50) NULL,
    SubType1 NVARCHAR(50) NULL,
    PickLocation NVARCHAR(50) NULL
)
GO
CREATE TABLE RFIDReadLocation (
    ReadLocation NVARCHAR(50) NOT NULL PRIMARY KEY,
    Description NVARCHAR(255) NULL
)
GO
CREATE TABLE RFIDBadgeNoRights (
    BadgeNo NVARCHAR(50) NOT NULL,
    RightCode NVARCHAR(50) NOT NULL
)
GO
CREATE TABLE RFIDKronosBadgeNo (
    BadgeNo NVARCHAR(50) NOT NULL PRIMARY KEY,
    EmployeeName NVARCHAR(100) NULL
)
GO
CREATE TABLE RFIDProcessCode (
    ProcessCode INT NOT NULL PRIMARY KEY,
    Description NVARCHAR(255) NULL
)
GO
CREATE TABLE ShopCalendar (
    ShopDate DATETIME NOT NULL PRIMARY KEY,
    Shift INT NULL,
    IsWorkDay BIT NOT NULL DEFAULT 1
)
GO
