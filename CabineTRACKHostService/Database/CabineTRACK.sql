-- The CabineTRACK database: stations, the event log and the tag observations.
-- T-SQL in the subset SQLite also runs (the SQL Server stand-in builds its catalog from this file).
CREATE TABLE Stations (
    StationName NVARCHAR(50) NOT NULL PRIMARY KEY,
    Description NVARCHAR(255) NULL,
    IPAddress NVARCHAR(50) NULL,
    StationID INT NULL,
    LocationID INT NULL,
    StationAlias NVARCHAR(50) NULL,
    StationStatus NVARCHAR(50) NULL,
    AlarmNotificationsActive BIT NOT NULL DEFAULT 0,
    DoNotMonitorAfterHours BIT NOT NULL DEFAULT 0,
    GroupName NVARCHAR(50) NULL,
    TagActivityMin INT NOT NULL DEFAULT 0,
    TagActivityMax INT NOT NULL DEFAULT 0,
    TagActivityTimePeriod INT NOT NULL DEFAULT 0,
    SeqNum INT NOT NULL DEFAULT 0
)
GO
CREATE TABLE EventLog (
    EventId INT IDENTITY(1,1) PRIMARY KEY,
    Timestamp DATETIME NOT NULL,
    Level NVARCHAR(20) NOT NULL,
    Message NVARCHAR(4000) NULL
)
GO
CREATE PROCEDURE spGetStationList
AS
BEGIN
    SELECT StationName, Description, IPAddress, StationID, LocationID, StationAlias, AlarmNotificationsActive,
           DoNotMonitorAfterHours, GroupName, TagActivityMin, TagActivityMax, TagActivityTimePeriod
    FROM Stations ORDER BY SeqNum, StationName;
END
GO
CREATE PROCEDURE spLogEvent @Timestamp DATETIME, @Level NVARCHAR(20), @Message NVARCHAR(4000)
AS
BEGIN
    INSERT INTO EventLog (Timestamp, Level, Message) VALUES (@Timestamp, @Level, @Message);
END
GO
CREATE TABLE TagObservations (
    RecordId INT IDENTITY(1,1) PRIMARY KEY,
    Timestamp DATETIME NOT NULL,
    ObsType SMALLINT NULL,
    TagId NVARCHAR(100) NULL,
    TagUniqueId BIGINT NULL,
    TagUniqueIdStart INT NULL,
    TagUniqueIdLen INT NULL,
    TagUniqueIdDigits NVARCHAR(100) NULL,
    TagEnvironmentID SMALLINT NULL,
    PollingProfileID SMALLINT NULL,
    TagAFI INT NULL,
    TagPartNo NVARCHAR(50) NULL,
    TagSerialNo INT NULL,
    TagPaletteSize TINYINT NULL,
    TagDSFID TINYINT NULL,
    TagMfdID INT NULL,
    StationName NVARCHAR(50) NULL,
    ReaderId SMALLINT NULL,
    Antenna SMALLINT NULL,
    SubscriptionID INT NULL,
    Location NVARCHAR(100) NULL,
    UserId NVARCHAR(50) NULL,
    LocationCode NVARCHAR(50) NULL,
    DefectCode NVARCHAR(50) NULL,
    Comment NVARCHAR(255) NULL,
    ProviderBasedScrap BIT NOT NULL DEFAULT 0,
    GroupId NVARCHAR(50) NULL,
    Code3 NVARCHAR(50) NULL,
    Code4 NVARCHAR(50) NULL,
    SproutNonSprout NVARCHAR(4000) NULL,
    PostedTime DATETIME NULL
)
GO
CREATE TABLE TagObservationSubCodes (
    RecordId BIGINT NOT NULL,
    Code1 NVARCHAR(50) NULL,
    Code2 NVARCHAR(50) NULL,
    Flag1 BIT NOT NULL DEFAULT 0
)
GO
-- Tags given out by a load request, and the load requests that found their tag already given out.
CREATE TABLE AllocatedTags (
    EnvironmentID SMALLINT NULL,
    PollingProfileID SMALLINT NULL,
    TagAFI INT NULL,
    TagPartNo NVARCHAR(50) NULL,
    TagSerialNo INT NULL,
    TagMfdID INT NULL,
    AllocatedTime DATETIME NOT NULL
)
GO
CREATE TABLE DuplicateTags (
    EnvironmentID SMALLINT NULL,
    PollingProfileID SMALLINT NULL,
    TagAFI INT NULL,
    TagPartNo NVARCHAR(50) NULL,
    TagSerialNo INT NULL,
    TagMfdID INT NULL,
    DetectedTime DATETIME NOT NULL
)
GO
CREATE TYPE AwcCodeFlagList AS TABLE (Code1 NVARCHAR(50), Code2 NVARCHAR(50), Flag1 BIT)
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
CREATE PROCEDURE spGetStationConfigFromStationNameOrFqdn @StationNameOrFqdn NVARCHAR(100)
AS
BEGIN
    SELECT StationName, Description, IPAddress, LocationID, StationID, StationAlias, AlarmNotificationsActive,
           DoNotMonitorAfterHours, GroupName, TagActivityMin, TagActivityMax, TagActivityTimePeriod
    FROM Stations WHERE StationName = @StationNameOrFqdn OR IPAddress = @StationNameOrFqdn;
END
GO
-- One count for the observation and one for each sub-code.
CREATE PROCEDURE spAddTagObservation @ObsTime DATETIME2, @TagUniqueId BIGINT, @TagEnvironmentID SMALLINT,
    @PollingProfileID SMALLINT, @TagAFI INT, @TagPartNo NVARCHAR(50), @TagSerialNo INT, @TagPaletteSize TINYINT,
    @TagDSFID TINYINT, @TagMfdID INT, @ReaderName NVARCHAR(50), @ReaderId NVARCHAR(50), @Antenna INT,
    @ObsType SMALLINT, @Location NVARCHAR(100), @UserId NVARCHAR(50), @LocationCode BIGINT, @DefectCode NVARCHAR(50),
    @Comment NVARCHAR(255), @ProviderBasedScrap BIT, @GroupId INT, @Code3 INT, @Code4 INT, @AwcCodeFlags AwcCodeFlagList READONLY
AS
BEGIN
    INSERT INTO TagObservations (Timestamp, ObsType, TagUniqueId, TagEnvironmentID, PollingProfileID, TagAFI, TagPartNo,
        TagSerialNo, TagPaletteSize, TagDSFID, TagMfdID, StationName, ReaderId, Antenna, Location, UserId, LocationCode,
        DefectCode, Comment, ProviderBasedScrap, GroupId, Code3, Code4)
    VALUES (@ObsTime, @ObsType, @TagUniqueId, @TagEnvironmentID, @PollingProfileID, @TagAFI, @TagPartNo,
        @TagSerialNo, @TagPaletteSize, @TagDSFID, @TagMfdID, @ReaderName, @ReaderId, @Antenna, @Location, @UserId, @LocationCode,
        @DefectCode, @Comment, ISNULL(@ProviderBasedScrap, 0), @GroupId, @Code3, @Code4);
    INSERT INTO TagObservationSubCodes (RecordId, Code1, Code2, Flag1)
    SELECT (SELECT MAX(RecordId) FROM TagObservations), Code1, Code2, Flag1 FROM @AwcCodeFlags;
END
GO
-- A load request for a tag already given out is recorded as a duplicate and counted; a new tag is
-- given out without a count.
CREATE PROCEDURE spAllocateDuplicateTag @EnvironmentID SMALLINT, @PollingProfileID SMALLINT, @TagAFI INT,
    @TagPartNo NVARCHAR(50), @TagSerialNo INT, @TagMfdID SMALLINT
AS
BEGIN
    INSERT INTO DuplicateTags (EnvironmentID, PollingProfileID, TagAFI, TagPartNo, TagSerialNo, TagMfdID, DetectedTime)
    SELECT EnvironmentID, PollingProfileID, TagAFI, TagPartNo, TagSerialNo, TagMfdID, GETDATE() FROM AllocatedTags
    WHERE EnvironmentID = @EnvironmentID AND PollingProfileID = @PollingProfileID AND TagAFI = @TagAFI
      AND TagPartNo = @TagPartNo AND TagSerialNo = @TagSerialNo AND TagMfdID = @TagMfdID;
    SET NOCOUNT ON;
    INSERT INTO AllocatedTags (EnvironmentID, PollingProfileID, TagAFI, TagPartNo, TagSerialNo, TagMfdID, AllocatedTime)
    SELECT @EnvironmentID, @PollingProfileID, @TagAFI, @TagPartNo, @TagSerialNo, @TagMfdID, GETDATE()
    WHERE NOT EXISTS (SELECT 1 FROM AllocatedTags
        WHERE EnvironmentID = @EnvironmentID AND PollingProfileID = @PollingProfileID AND TagAFI = @TagAFI
          AND TagPartNo = @TagPartNo AND TagSerialNo = @TagSerialNo AND TagMfdID = @TagMfdID);
END
GO
-- How many repair codes the tag has collected.
CREATE PROCEDURE spFindAllAwcCodeFlags @TagUniqueId BIGINT
AS
BEGIN
    SELECT COUNT(*) FROM TagObservationSubCodes s JOIN TagObservations o ON o.RecordId = s.RecordId
    WHERE o.TagUniqueId = @TagUniqueId;
END
GO
CREATE PROCEDURE spGetItemBaseRecord @ItemBase NVARCHAR(50)
AS
BEGIN
    SELECT * FROM RFIDItemBase WHERE ItemBase = @ItemBase;
END
GO
CREATE PROCEDURE spGetItemBaseTable
AS
BEGIN
    SELECT * FROM RFIDItemBase ORDER BY ItemBase;
END
GO
CREATE PROCEDURE spCheckForDuplicateTagUniqueID @TagUniqueID BIGINT
AS
BEGIN
    SELECT COUNT(*) FROM TagObservations WHERE TagUniqueId = @TagUniqueID;
END
GO
CREATE PROCEDURE spGetUnpostedTagObservations @NumTransactions INT
AS
BEGIN
    SELECT TOP (@NumTransactions) RecordId, Timestamp, ObsType, TagId, StationName, ReaderId, Antenna, Location, UserId,
           LocationCode, DefectCode, Comment, GroupId, ProviderBasedScrap, Code3, Code4
    FROM TagObservations WHERE PostedTime IS NULL ORDER BY RecordId;
END
GO
CREATE PROCEDURE spGetTagObSubCodes @RecordId BIGINT
AS
BEGIN
    SELECT Code1, Code2, Flag1 FROM TagObservationSubCodes WHERE RecordId = @RecordId;
END
GO
CREATE PROCEDURE spUpdateTagObsPostTime @PostedTime DATETIME, @RecordId BIGINT
AS
BEGIN
    UPDATE TagObservations SET PostedTime = @PostedTime WHERE RecordId = @RecordId;
END
GO
-- A socket station's observation. One count for the observation and one for each sub-code, which
-- come as the text "... (Code1 a, Code2 b, Flag1 True);(Code1 c, Code2 d, Flag1 False)".
CREATE PROCEDURE spInsertTagObservation @Timestamp DATETIME, @TagId NVARCHAR(100), @TagUniqueIdStart INT,
    @TagUniqueIdLen INT, @TagUniqueId NVARCHAR(100), @StationName NVARCHAR(50), @ReaderId SMALLINT, @Antenna SMALLINT,
    @SubscriptionID INT, @Location NVARCHAR(100), @UserId NVARCHAR(50), @LocationCode NVARCHAR(50),
    @DefectCode NVARCHAR(50), @Comment NVARCHAR(255), @ProviderBasedScrap BIT, @GroupId NVARCHAR(50),
    @Code3 NVARCHAR(50), @Code4 NVARCHAR(50), @SubCodes NVARCHAR(4000), @SproutNonSprout NVARCHAR(4000)
AS
BEGIN
    INSERT INTO TagObservations (Timestamp, ObsType, TagId, TagUniqueId, TagUniqueIdStart, TagUniqueIdLen, TagUniqueIdDigits,
        StationName, ReaderId, Antenna, SubscriptionID, Location, UserId, LocationCode, DefectCode, Comment,
        ProviderBasedScrap, GroupId, Code3, Code4, SproutNonSprout)
    VALUES (@Timestamp, NULL, @TagId, CAST(@TagUniqueId AS BIGINT), @TagUniqueIdStart, @TagUniqueIdLen, @TagUniqueId,
        @StationName, @ReaderId, @Antenna, @SubscriptionID, @Location, @UserId, @LocationCode, @DefectCode, @Comment,
        ISNULL(@ProviderBasedScrap, 0), @GroupId, @Code3, @Code4, @SproutNonSprout);
    WITH Codes (Item, Rest) AS (
        SELECT CAST('' AS NVARCHAR(4000)), CAST(SUBSTRING(@SproutNonSprout, CHARINDEX('(', @SproutNonSprout) + 1, 4000) AS NVARCHAR(4000))
        WHERE CHARINDEX('(', @SproutNonSprout) > 0
        UNION ALL
        SELECT CAST(SUBSTRING(Rest, 1, CASE WHEN CHARINDEX(';', Rest) = 0 THEN LEN(Rest) ELSE CHARINDEX(';', Rest) - 1 END) AS NVARCHAR(4000)),
               CAST(CASE WHEN CHARINDEX(';', Rest) = 0 THEN '' ELSE SUBSTRING(Rest, CHARINDEX(';', Rest) + 2, 4000) END AS NVARCHAR(4000))
        FROM Codes WHERE Rest <> ''
    )
    INSERT INTO TagObservationSubCodes (RecordId, Code1, Code2, Flag1)
    SELECT (SELECT MAX(RecordId) FROM TagObservations),
           SUBSTRING(Item, 7, CHARINDEX(', Code2 ', Item) - 7),
           SUBSTRING(Item, CHARINDEX(', Code2 ', Item) + 8, CHARINDEX(', Flag1 ', Item) - CHARINDEX(', Code2 ', Item) - 8),
           CASE WHEN SUBSTRING(Item, CHARINDEX(', Flag1 ', Item) + 8, 10) = 'True)' THEN 1 ELSE 0 END
    FROM Codes WHERE Item <> '';
END
GO
