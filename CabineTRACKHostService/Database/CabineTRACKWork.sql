-- The production floor's database: the tables the snapshot copies, the glaze pallets, and the RFID
-- export. T-SQL in the subset SQLite also runs.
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
CREATE TABLE GlazePallets (
    PalletID NVARCHAR(50) NOT NULL,
    ItemBase NVARCHAR(50) NOT NULL,
    Color NVARCHAR(50) NULL,
    OrderNo NVARCHAR(50) NULL,
    Quantity INT NOT NULL DEFAULT 0,
    ParentItemBase NVARCHAR(50) NULL,
    Length DECIMAL(10,3) NULL,
    Width DECIMAL(10,3) NULL,
    Style NVARCHAR(50) NULL,
    ProductGroup NVARCHAR(50) NULL,
    ModularDetailCharacteristics NVARCHAR(100) NULL,
    ProcessCode TINYINT NULL
)
GO
CREATE PROCEDURE spGlazePalletGet @PalletID NVARCHAR(50)
AS
BEGIN
    SELECT PalletID, ItemBase, Color, OrderNo, Quantity, ParentItemBase, Length, Width, Style, ProductGroup,
           ModularDetailCharacteristics, ProcessCode
    FROM GlazePallets WHERE PalletID = @PalletID;
END
GO
-- The RFID export (the PeltaFen import). A transaction is kept as its header row and as the 30 fields
-- of PeltaFen's fixed record layout, one row each, which is what the header call counts; each detail
-- line is one row more.
CREATE TABLE RFIDExport (
    ExportId INT IDENTITY(1,1) PRIMARY KEY,
    MfrCode NVARCHAR(20) NULL,
    PlantCode NVARCHAR(20) NULL,
    StationId NVARCHAR(20) NULL,
    ShiftDate DATETIME NULL,
    Shift NVARCHAR(20) NULL,
    SerialNumber NVARCHAR(20) NULL,
    TimeStamp DATETIME NULL,
    RecordType NVARCHAR(20) NULL,
    ReadLocation NVARCHAR(510) NULL,
    ItemNumber NVARCHAR(50) NULL,
    GroupId NVARCHAR(50) NULL,
    Code1 NVARCHAR(50) NULL,
    Code2 NVARCHAR(50) NULL,
    Flag1 NVARCHAR(10) NULL,
    UserId NVARCHAR(50) NULL,
    SentDate DATETIME NULL,
    Code3 NVARCHAR(50) NULL,
    Code4 NVARCHAR(50) NULL
)
GO
CREATE TABLE RFIDExportLayout (
    FieldNo INT NOT NULL PRIMARY KEY,
    FieldName NVARCHAR(50) NOT NULL
)
GO
INSERT INTO RFIDExportLayout (FieldNo, FieldName) VALUES (1, 'MfrCode'), (2, 'PlantCode'), (3, 'StationId'),
    (4, 'ShiftDate'), (5, 'Shift'), (6, 'SerialNumber'), (7, 'TimeStamp'), (8, 'RecordType'), (9, 'ReadLocation'),
    (10, 'ItemNumber'), (11, 'GroupId'), (12, 'Code1'), (13, 'Code2'), (14, 'Flag1'), (15, 'UserId'), (16, 'SentDate'),
    (17, 'Code3'), (18, 'Code4'), (19, 'Reserved19'), (20, 'Reserved20'), (21, 'Reserved21'), (22, 'Reserved22'),
    (23, 'Reserved23'), (24, 'Reserved24'), (25, 'Reserved25'), (26, 'Reserved26'), (27, 'Reserved27'),
    (28, 'Reserved28'), (29, 'Reserved29'), (30, 'Reserved30')
GO
CREATE TABLE RFIDExportFields (
    ExportId INT NOT NULL,
    FieldNo INT NOT NULL,
    FieldValue NVARCHAR(510) NULL
)
GO
CREATE TABLE RFIDExportDetail (
    ExportId INT NOT NULL,
    Code1 NVARCHAR(50) NULL,
    Code2 NVARCHAR(50) NULL,
    Flag1 NVARCHAR(10) NULL
)
GO
CREATE PROCEDURE cabinetrack_sp_insert_rfid_exp @MfrCode NVARCHAR(20), @PlantCode NVARCHAR(20), @StationId NVARCHAR(20),
    @ShiftDate DATETIME, @Shift NVARCHAR(20), @SerialNumber NVARCHAR(20), @TimeStamp DATETIME, @RecordType NVARCHAR(20),
    @ReadLocation NVARCHAR(510), @ItemNumber NVARCHAR(50), @GroupId NVARCHAR(50), @Code1 NVARCHAR(50), @Code2 NVARCHAR(50),
    @Flag1 NVARCHAR(10), @UserId NVARCHAR(50), @SentDate DATETIME, @Code3 NVARCHAR(50), @Code4 NVARCHAR(50)
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO RFIDExport (MfrCode, PlantCode, StationId, ShiftDate, Shift, SerialNumber, TimeStamp, RecordType,
        ReadLocation, ItemNumber, GroupId, Code1, Code2, Flag1, UserId, SentDate, Code3, Code4)
    VALUES (@MfrCode, @PlantCode, @StationId, @ShiftDate, @Shift, @SerialNumber, @TimeStamp, @RecordType,
        @ReadLocation, @ItemNumber, @GroupId, @Code1, @Code2, @Flag1, @UserId, @SentDate, @Code3, @Code4);
    SET NOCOUNT OFF;
    INSERT INTO RFIDExportFields (ExportId, FieldNo, FieldValue)
    SELECT (SELECT MAX(ExportId) FROM RFIDExport), FieldNo,
        CASE FieldNo WHEN 1 THEN @MfrCode WHEN 2 THEN @PlantCode WHEN 3 THEN @StationId WHEN 4 THEN CAST(@ShiftDate AS NVARCHAR(510))
            WHEN 5 THEN @Shift WHEN 6 THEN @SerialNumber WHEN 7 THEN CAST(@TimeStamp AS NVARCHAR(510)) WHEN 8 THEN @RecordType
            WHEN 9 THEN @ReadLocation WHEN 10 THEN @ItemNumber WHEN 11 THEN @GroupId WHEN 12 THEN @Code1
            WHEN 13 THEN @Code2 WHEN 14 THEN @Flag1 WHEN 15 THEN @UserId WHEN 16 THEN CAST(@SentDate AS NVARCHAR(510)) WHEN 17 THEN @Code3
            WHEN 18 THEN @Code4 END
    FROM RFIDExportLayout;
END
GO
CREATE PROCEDURE cabinetrack_sp_insert_rfid_exp_detail @Code1 NVARCHAR(50), @Code2 NVARCHAR(50), @Flag1 NVARCHAR(10)
AS
BEGIN
    INSERT INTO RFIDExportDetail (ExportId, Code1, Code2, Flag1)
    VALUES ((SELECT MAX(ExportId) FROM RFIDExport), @Code1, @Code2, @Flag1);
END
GO
